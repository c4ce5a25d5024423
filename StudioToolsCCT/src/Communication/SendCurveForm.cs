/*
 * Runs a modal dialog that writes the curve identification records to a connected relay, then
 * reads back its version and reference records, and finally saves the curve and sends it as a
 * block. All relay traffic goes through one CommunicationPresenter. Each command follows the same
 * pattern: set CellAddress and SendValue, call Execute, then read TransferResult or
 * ReceivedCellValue. The grid holds two rows, Reference and Version. Each row has an Offline cell
 * filled from the curve and an Online cell filled from the relay. Send is enabled only after "Get
 * Curve Ref" succeeds and the two version cells match, and choosing another characteristic clears
 * that state again. Send_Click points the curve's shadow file at a temporary file around the
 * save-and-send, and always restores the original name, directory and creation method afterwards.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using CCTCommunicationsLib;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Interface;
using Studio.Tools.CCT.View.Commands;
using Studio.Tools.CCT.View.GraphView;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// This form is a dialog used to send a curve to the product.
    /// </summary>
    public class SendCurveForm : Form, IView
    {
        #region Constant fields
        /// <summary>
        /// Constant that contains the curve domain. For the moment this value is always the same.
        /// </summary>
        public const int DOMAIN_VALUE = 6;
        /// <summary>
        /// Address where the curve domain value is located, in the product.
        /// </summary>
        public const int DOMAIN_RECORD_ADDRESS = 4;
        /// <summary>
        /// Address where the subdomain record is located. Using this record the product knows which
        /// curve characteristic is the graph representing.
        /// </summary>
        public const int SUBDOMAIN_RECORD_ADDRESS = 8;

        /// <summary>
        /// Number of "Curve N" entries added after the placeholder item in the characteristic combo
        /// box. SubDomainFromBox accepts exactly indices 1 to 4, so that switch must change
        /// together with this count.
        /// </summary>
        private const int NUMBER_OF_SUBDOMAINS_SUPPORTED = 4;

        /// <summary>
        /// The model number record value corresponds to the relay model.
        /// </summary>
        public const int MODEL_NUMBER_RECORD_ADDRESS = 6;

        /// <summary>
        /// The reference record value corresponds to the reference set on the relay.
        /// </summary>
        public const int REFERENCE_RECORD_ADDRESS = 24;

        /// <summary>
        /// The version record value corresponds to the curve version offline and on relay memories.
        /// </summary>
        public const int VERSION_RECORD_ADDRESS = 12;

        /// <summary>
        /// Keeps a single byte of each half of the 16-bit version record. For example, 0x0102
        /// splits into high 1 and low 2.
        /// </summary>
        private const int byteMask = 0xFF;
        #endregion

        #region Member fields
        /// <summary>
        /// Shared by every read, write and send in this form. Each call first sets CellAddress or
        /// SendValue on it, then executes a command, so the value left behind by one call is
        /// visible to the next.
        /// </summary>
        private CommunicationPresenter mPresenter;

        private Curve mCurve;

        /// <summary>
        /// We need to work with temporary file, but on send has finished we need to use the file contained in the project.
        /// This field contains the original file name.
        /// </summary>
        private string mCurveOriginalFileName;
        /// <summary>
        /// We need to work with temporary file, but on send has finished we need to use the file contained in the project.
        /// This field contains the original file directory.
        /// </summary>
        private string mCurveOriginalFileDir;

        /// <summary>
        /// We need to work with temporary file, but on send has finished we need to use the file contained in the project.
        /// This field contains the original file creation method.
        /// </summary>
        private Curve.CurveCreationMethod mCurveOriginalCreationMethod;

        /// <summary>
        /// Set to true only in Upload_Click, when the records were read and the offline and online
        /// version texts match. A characteristic change clears it. SetControlsVisibility copies it
        /// into buttonSend.Enabled.
        /// </summary>
        private bool mReadyToSend;

        /// <summary>
        /// Grid row indices returned by Rows.Add in FillValuesToAttributesControl. They are used
        /// later to write the online values and to relabel the row headers.
        /// </summary>
        private int mReferenceRowIndex;
        private int mVersionRowIndex;

        #endregion

        #region Constructor
        /// <summary>
        /// This constructor receives a Form as parent and a Curve to send.
        /// </summary>
        /// <param name="parent">The form that will be the parent of this dialog</param>
        /// <param name="curve">The curve that will be sended to the product</param>
        public SendCurveForm(Form parent, Curve curve)
        {
            // Owner must be set here because Send_Click casts it to CurveGraphForm and refuses to
            // send when the cast yields null.
            Owner = parent;
            if (curve == null) 
                throw new ArgumentNullException(
                    "curve parameter", 
                    "SendCurveForm constructor: parameter is null.");
            // Controls must exist before the steps below add grid rows, fill the combo box and set
            // texts.
            InitializeComponent();
            this.Curve = curve;
            textBoxCurveName.Text = Curve.NameLow;
            // The grid rows are added before ChangeLanguage runs, because
            // UpdateDataGridViewRecordsPresenter indexes both rows by their stored indices.
            this.FillValuesToAttributesControl();
            this.PresenterSetup();
            // The combo box is still empty at this point (SelectedIndex is -1), so both buttons
            // start disabled.
            this.SetControlsVisibility();
            this.ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);
            // ChangeLanguage below carries the "ChangeLanguage" CommandHandler attribute; this
            // call registers the form with CommandManager.
            CommandManager.RegisterHandlers(this);
            // ChangeLanguage has already filled the list once. The list is refilled here, leaving
            // the placeholder at index 0 selected and four curve entries after it.
            FillValuesToSubDomainControl();
        }

        /// <summary>
        /// Initialize the CommunicationPresenter attribute.
        /// </summary>
        private void PresenterSetup()
        {
            // StayConnectionOpened is set to true so the connection opened in Upload_Click can
            // serve several record commands in a row. DisposeEx resets it to false before
            // disposing the presenter.
            mPresenter = CommunicationPresenter.Instance(this);
            mPresenter.StayConnectionOpened = true;
            mPresenter.Curve = Curve;
            mPresenter.CommSettings = CCTCommunicationsLib.ConnectionManager.GetPreferedConnectionParams();
        }
        /// <summary>
        /// Releases the communication presenter when this <see cref="SendCurveForm"/> is disposed.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> [disposing].</param>
        protected void DisposeEx(bool disposing)
        {
            // Called from Dispose only when the presenter was created. The keep-open flag is
            // cleared first, and then the presenter is disposed.
            if (disposing && mPresenter != null)
            {
                mPresenter.StayConnectionOpened = false;
                mPresenter.Dispose();
            }
        }
        #endregion

        #region Curve parameters control related methods
        /// <summary>
        /// This methods fills the Attributes control with the attributes values.
        /// </summary>
        private void FillValuesToAttributesControl()
        {
            // Each row gets its offline value now and an empty online value until the relay is
            // read. The Reference row shows Curve.NameLow, and the Version row shows Template.Id,
            // or empty when there is no template.
            String curveName = String.Empty;
            // retrieve values from the curve
            if (Curve != null)
            {
                curveName = Curve.NameLow;
            }
            object[] rowValues = {curveName, String.Empty};
            // Rows.Add returns the new row index. The property setter clamps negative values to 0.
            ReferenceRowIndex = dataGridViewRecordsPresenter.Rows.Add(rowValues); 
            dataGridViewRecordsPresenter.Rows[ReferenceRowIndex].HeaderCell.Value = LanguageResources.GetString("Reference");

            String curveVersion = String.Empty;
            if (Curve != null && Curve.Template != null)
            {
                curveVersion = Curve.Template.Id;
            }
            object[] rowValuesVersion = { curveVersion, String.Empty };
            VersionRowIndex = dataGridViewRecordsPresenter.Rows.Add(rowValuesVersion);
            dataGridViewRecordsPresenter.Rows[VersionRowIndex].HeaderCell.Value = LanguageResources.GetString("Version");

            dataGridViewRecordsPresenter.AutoResizeColumns();
            dataGridViewRecordsPresenter.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
        }

        #endregion

        #region Error Message Handling
        /// <summary>
        /// Used to show error messages
        /// </summary>
        /// <param name="errorText"></param>
        public DialogResult ShowErrorInMessageBox(string errorText)
        {
            return MessageBox.Show(this,
                    errorText,
                    LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
        }

        #endregion
        #region Form control events
        /// <summary>
        /// When the user clicks the Upload from relay button, the form will call this method.
        /// This method opens the connection to the product, store the live curve version and reference
        /// record values, and enables to send button.
        /// </summary>
        /// <param name="sender">Control that sent this event.</param>
        /// <param name="e">Notes about the event.</param>
        private void Upload_Click(object sender, EventArgs e)
        {
            // The curve is handed to the presenter again before connecting. When opening fails, an
            // error is shown and the method returns without touching mReadyToSend or the buttons.
            mPresenter.Curve = Curve;
            mPresenter.Execute(ExecuteCommandTag.OpenConnection);
            if (mPresenter.TransferResult != OperationResultTag.Ok)
            {
                MessageBox.Show(this,
                    LanguageResources.GetString("ErrorDuringConnectionOpening"),
                    LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                return;
            }
            // A failed domain or subdomain write leaves Send disabled. Otherwise the Offline and
            // Online version texts are compared after lowercasing and trimming. For example,
            // Template.Id "1.0" and online record 0x0100, shown as "1.0", enable Send. An online
            // read that failed leaves the cell empty, so the texts never match.
            if (UploadDataToCurveIdentification())
            {
                // continue
                if ((dataGridViewRecordsPresenter[OFFLINE_COLUMN_INDEX, VersionRowIndex].Value.ToString().ToLowerInvariant().Trim().Equals(
                        dataGridViewRecordsPresenter[ONLINE_COLUMN_INDEX, VersionRowIndex].Value.ToString().ToLowerInvariant().Trim())))
                {
                    // records read
                    mReadyToSend = true;
                }
                else
                {
                    // records have different value
                    mReadyToSend = false;
                }
            }
            else
            {
                mReadyToSend = false;
            }
            SetControlsVisibility();
        }

        /// <summary>
        /// Writes the domain record and then the subdomain record; a failure of either one stops
        /// here and returns false. The version and reference reads that follow only show an error
        /// on failure and still return true.
        /// </summary>
        private bool UploadDataToCurveIdentification()
        {
            if (!SendDomainRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringSendingDomainRecord"));
                return false;
            }

            if (!SendSubDomainRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringSendingSubdomainRecord"));
                return false;
            }

            if (!this.UpdateVersionRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringReadingVersionRecord"));
            }

            if (!this.UpdateReferenceRecord())
            {
                ShowErrorInMessageBox(LanguageResources.GetString("ErrorDuringReadingReferenceRecord"));
            }
            return true;
        }

        /// <summary>
        /// The method handles the send button click, so it saves the curve and sends it
        /// to the product by calling the SendCurveToRelay method.
        /// </summary>
        /// <param name="sender">Control that sent this event.</param>
        /// <param name="e">Notes about the event.</param>
        private void Send_Click(object sender, EventArgs e)
        {
            // Any save or send failure leaves the curve's file name, directory and creation method
            // restored to their values from before the click.
            int err = 0;

            // Saving is delegated to the owning graph form, so the dialog works only when opened
            // with a CurveGraphForm as parent.
            CurveGraphForm cgf = Owner as CurveGraphForm;
            if (Curve == null || cgf == null)
            {
                MessageBox.Show(this,
                        LanguageResources.GetString("InternalError"),
                        LanguageResources.GetString("Error"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                return;
            }

            // Domain is stored as text, so the constant 6 becomes "6".
            Curve.Domain = DOMAIN_VALUE.ToString();
            try
            {
                // The placeholder selection makes SubDomainFromBox throw. The exception is shown
                // and the method returns before any file parameters are changed.
                Curve.SubDomain = SubDomainFromBox;
            }
            catch (IndexOutOfRangeException ex)
            {
                MessageBox.Show(this,
                        ex.Message,
                        LanguageResources.GetString("InternalError"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                return;
            }

            // SaveProductCurve runs while the curve's shadow file points at the temporary path
            // chosen by StoreCurrentCurveParams.
            StoreCurrentCurveParams();
            err = cgf.SaveProductCurve();
            // A result of 1 restores the parameters silently. A result of 0 sends the curve, and
            // any other value restores the parameters and reports that saving failed. A failed
            // send (-1) only restores the parameters and shows no message.
            switch (err)
            {
                case 1:
                    RestoreCurrentCurveParams();
                    break;
                case 0:
                    err = SendCurveToRelay();
                    if (err == 0)
                    {
                        MessageBox.Show(this,
                                LanguageResources.GetString("OperationSuccess"),
                                LanguageResources.GetString("Information"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information);
                        // After a successful send, the records are re-read so the Online column
                        // shows what the relay now holds. This also recomputes mReadyToSend.
                        this.Upload_Click(sender, e);
                    }
                    // Runs after the refresh above, so the temporary file is deleted only once
                    // sending and re-reading are done.
                    RestoreCurrentCurveParams();
                    break;
                default:
                    RestoreCurrentCurveParams();
                    MessageBox.Show(this,
                        LanguageResources.GetString("SavingFailed"),
                        LanguageResources.GetString("Error"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                    break;
            }
        }

        /// <summary>
        /// Saves the shadow file name, directory and creation method, then points the shadow file
        /// at a random ".crv" name in the system temp directory. If the temp path cannot be
        /// obtained, it uses an empty directory with the original name instead. The creation method
        /// is set to BySend in either case. RestoreCurrentCurveParams must follow, because it
        /// relies on the values saved here.
        /// </summary>
        private void StoreCurrentCurveParams()
        {
            this.CurveOriginalFileName = Curve.ShadowCurve.FileName;
            this.CurveOriginalFileDir = Curve.ShadowCurve.FileDir;
            this.CurveOriginalCreationMethod = Curve.CreationMethod;
            try
            {
                Curve.ShadowCurve.FileDir = System.IO.Path.GetTempPath();
                Curve.ShadowCurve.FileName = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName()) + ".crv";
            }
            catch (Exception)
            {
                Curve.ShadowCurve.FileDir = String.Empty;
                Curve.ShadowCurve.FileName = this.CurveOriginalFileName;
            }
            Curve.CreationMethod = Curve.CurveCreationMethod.BySend;
        }
        /// <summary>
        /// Restore the original curve parameters
        /// </summary>
        private void RestoreCurrentCurveParams()
        {
            // Deletes whatever file the shadow curve currently points to, ignoring any error. It
            // then puts back the three values saved by StoreCurrentCurveParams.
            try
            {
                System.IO.File.Delete(Curve.ShadowCurve.FilePath);
            }
            catch (Exception)
            {
                // ignore, file is locked
            }
            Curve.ShadowCurve.FileName = CurveOriginalFileName;
            Curve.ShadowCurve.FileDir = CurveOriginalFileDir;
            Curve.CreationMethod = CurveOriginalCreationMethod;
        }

        /// <summary>
        /// Read the device model number from the Relay live data and return it
        /// </summary>
        /// <returns></returns>
        private string ReadOnlineModelNumber()
        {
            // Returns an empty string when the model number record cannot be read. Otherwise it
            // returns the presenter's ReceivedCellValue.
            String onlineModelNumber = String.Empty;
            if (!ReadOnlineRecord(MODEL_NUMBER_RECORD_ADDRESS))
            {
                return onlineModelNumber;
            }
            if (mPresenter != null)
            {
                onlineModelNumber = mPresenter.ReceivedCellValue;
            }
            return onlineModelNumber;
        }

        /// <summary>
        /// If the form is closed the method, closes the opened connection.
        /// </summary>
        /// <param name="sender">Control that sent this event.</param>
        /// <param name="e">Notes about the event.</param>
        private void Close_MouseClick(object sender, MouseEventArgs e)
        {
            // The connection is closed only when it is open. A close failure is shown as a
            // warning, but the dialog closes anyway.
            if (mPresenter != null && mPresenter.IsConnectionOpened)
            {
                mPresenter.Execute(ExecuteCommandTag.CloseConnection);
                if (mPresenter.TransferResult != OperationResultTag.Ok)
                {
                    MessageBox.Show(this,
                        LanguageResources.GetString("ErrorDuringConnectionClosing"),
                        LanguageResources.GetString("Warning"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
            }
            this.Close();
        }
        /// <summary>
        /// Used to enable/disable the Send button according to user action
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void comboBoxCurveCharacteristic_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A different characteristic means different subdomain and version records, so the
            // previous comparison no longer counts and Send stays disabled until "Get Curve Ref"
            // runs again.
            mReadyToSend = false;
            SetControlsVisibility();
        }
        #endregion

        #region Form control methods
        /// <summary>
        /// Used to Enable/Disable controls
        /// </summary>
        private void SetControlsVisibility()
        {
            
            // Index 0 is the placeholder and -1 means an empty list, so only a real characteristic
            // enables "Get Curve Ref".
            if (comboBoxCurveCharacteristic.SelectedIndex > 0)
            {
                buttonUpload.Enabled = true;
            }
            else
            {
                buttonUpload.Enabled = false;
            }
            if (mReadyToSend)
            {
                buttonSend.Enabled = true;
            }
            else
            {
                buttonSend.Enabled = false;
            }
            return ;
        }

        /// <summary>
        /// Never holds a negative value; a negative assignment becomes 0.
        /// </summary>
        private int ReferenceRowIndex
        {
            get { return mReferenceRowIndex; }
            set
            {
                if (value < 0)
                {
                    value = 0;
                }
                mReferenceRowIndex = value;
            }
        }
        private int VersionRowIndex
        {
            get { return mVersionRowIndex; }
            set
            {
                if (value < 0)
                {
                    value = 0;
                }
                mVersionRowIndex = value;
            }
        }

        /// <summary>
        /// Update the value on the records with rowIndex index 
        /// </summary>
        /// <param name="rowIndex"></param>
        /// <param name="value"></param>
        private void UpdateOnlineRecordValueOnForm(int rowIndex, string value)
        {
            // Any exception, such as a row index beyond the grid, is swallowed and the grid is
            // left as it was.
            try
            {
                DataGridViewRow row = dataGridViewRecordsPresenter.Rows[rowIndex];
                row.Cells[ONLINE_COLUMN_INDEX].Value = value;
                dataGridViewRecordsPresenter.AutoResizeColumns();
            }
            catch (Exception)
            {
                ;
            }
        }

        #region Subdomain value related methods
        /// <summary>
        /// Used to retrieve subdomain id
        /// </summary>
        private int SubDomainFromBox
        {
            // Maps combo index 1 to 4 onto subdomain 0 to 3. For example, "Curve 3" at index 3
            // becomes 2. Index 0, or any other index, throws IndexOutOfRangeException with a
            // localized message, which Send_Click shows to the user.
            get 
            {
                int tempValue = 0;
                switch (comboBoxCurveCharacteristic.SelectedIndex)
                {
                    case 1:
                    case 2:
                    case 3:
                    case 4:
                        tempValue = comboBoxCurveCharacteristic.SelectedIndex - 1;
                        break;
                    default:
                    case 0:
                        throw new IndexOutOfRangeException(LanguageResources.GetString("TheSubdomainRecordIsOutOfRange"));
                }
                return tempValue; 
            }
        }

        /// <summary>
        /// Used to Fill the subdomain list of Characteristics
        /// </summary>
        public void FillValuesToSubDomainControl()
        {            
            // The entries are built from the localized "Curve" word plus a number from 1 to
            // NUMBER_OF_SUBDOMAINS_SUPPORTED.
            ComboBox targetControl = comboBoxCurveCharacteristic;
            if (targetControl == null)
            {
                return;
            }

            string curveNamePrefix = LanguageResources.GetString("Curve") + " ";

            // Resetting returns the selection to the placeholder, so after a language change the
            // user has to pick the characteristic again.
            ResetSubdomain(targetControl);

            // BeginUpdate and EndUpdate bracket the adds so the list is repainted once rather than
            // once per item.
            targetControl.BeginUpdate();

            for (int i = 1; i <= NUMBER_OF_SUBDOMAINS_SUPPORTED; ++i)
            {
                targetControl.Items.Add(curveNamePrefix + i.ToString());
            }

            targetControl.EndUpdate();
        }

        /// <summary>
        /// Used to reset the subdomain list of characteristics
        /// </summary>
        /// <param name="cb"></param>
        public void ResetSubdomain(ComboBox cb)
        {
            // Leaves exactly one item, the localized "SelectCharacteristic" placeholder, and
            // selects it at index 0.
            cb.Items.Clear();
            cb.Items.Add(LanguageResources.GetString("SelectCharacteristic"));
            cb.SelectedIndex = 0;
        }
        #endregion

        #region Version record related methods
        /// <summary>
        /// Used to read and update the online version record value
        /// </summary>
        /// <returns></returns>
        private bool UpdateVersionRecord()
        {
            // A failed read blanks the Online version cell and returns false. When the read
            // succeeds, the received text is parsed as a short and shown as "high.low". For
            // example, "258" (0x0102) is shown as "1.2". Text that does not parse, or does not fit
            // in a short, leaves the cell empty, but the method still returns true.
            if (!ReadOnlineRecord(VERSION_RECORD_ADDRESS))
            {
                UpdateOnlineRecordValueOnForm(VersionRowIndex, String.Empty);
                return false;
            }

            string onlineVersion = String.Empty;
            if (mPresenter.TransferResult == OperationResultTag.Ok)
            {
                try
                {
                    onlineVersion = ConvertIntToVersionRecordFormat(
                        Convert.ToInt16(mPresenter.ReceivedCellValue));
                }
                catch (Exception)
                {
                    ;
                }
            }
            UpdateOnlineRecordValueOnForm(VersionRowIndex, onlineVersion);
            
            return true;
        }


        /// <summary>
        /// Formats the high byte before the low byte. The shift on a negative short sign-extends,
        /// so the mask keeps each part within 0 to 255. For example, -1 becomes "255.255".
        /// </summary>
        private string ConvertIntToVersionRecordFormat(
            short p)
        {
            String lowByte = Convert.ToString(p & byteMask);
            String highByte = Convert.ToString((p >> 8) & byteMask);
            return String.Format("{0}.{1}", highByte, lowByte);
        }

        /// <summary>
        /// Inverse of ConvertIntToVersionRecordFormat. It takes the first two dot-separated parts
        /// as high and low and ignores any further parts. For example, "1.0" becomes 0x0100, which
        /// is 256. Any part that does not parse sets both bytes to 0.
        /// </summary>
        private short ConvertVersionRecordFormatToInt(
            String p)
        {
            String[] s = p.Split(new char[]{'.'});
            int lowByte = 0x00;
            int highByte = 0x00;
            try
            {
                if (s.GetLength(0) > 0)
                {
                    highByte = Convert.ToInt16(s[0]);
                }
                if (s.GetLength(0) > 1)
                {
                    lowByte = Convert.ToInt16(s[1]);
                }
            }
            catch (Exception)
            {
                lowByte = highByte = 0x00;
            }
            // Each part is masked to one byte, so "1.300" keeps 300 & 0xFF = 44 and gives 0x012C.
            // A high byte of 128 or more makes the cast result negative; for example, "200.0"
            // gives -14336.
            int result = ((highByte & byteMask) << 8) | (lowByte & byteMask);
            return (short)result;
        }
        #endregion
        #region Reference record related methods
        /// <summary>
        /// Used to read and update the online reference record value
        /// </summary>
        /// <returns></returns>
        private bool UpdateReferenceRecord()
        {
            // A failed read blanks the Online reference cell and returns false. Otherwise the
            // first 16 characters, trimmed, are shown. A value shorter than 16 characters makes
            // Substring throw, and the cell is then left empty.
            if (!ReadOnlineRecord(REFERENCE_RECORD_ADDRESS))
            {
                UpdateOnlineRecordValueOnForm(ReferenceRowIndex, String.Empty);
                return false;
            }

            string onlineReference = String.Empty;
            if (mPresenter.TransferResult == OperationResultTag.Ok)
            {
                try
                {
                    onlineReference = mPresenter.ReceivedCellValue.Substring(0,16).Trim();
                }
                catch (Exception)
                {
                    onlineReference = string.Empty;
                }
            }
            UpdateOnlineRecordValueOnForm(ReferenceRowIndex, onlineReference);
            return (mPresenter.TransferResult == OperationResultTag.Ok);
        }
        #endregion
        #region Record communitacions related methods
        /// <summary>
        /// Send a command to the Relay to read the record at cellAddress
        /// </summary>
        /// <param name="cellAddress"></param>
        /// <returns></returns>
        private bool ReadOnlineRecord(
            ushort cellAddress)
        {
            // After a successful read, the value is available in the presenter's
            // ReceivedCellValue. The int address constants convert implicitly to ushort here.
            mPresenter.CellAddress = cellAddress;
            mPresenter.Execute(ExecuteCommandTag.ReceiveCellFrom);
            return (mPresenter.TransferResult == OperationResultTag.Ok);
        }
      
        /// <summary>
        /// Writes whatever SendValue the presenter currently holds to the given record.
        /// </summary>
        private bool WriteOnlineRecord(
            ushort cellAddress)
        {
            mPresenter.CellAddress = cellAddress;
            mPresenter.Execute(ExecuteCommandTag.SendCellTo);
            return (mPresenter.TransferResult == OperationResultTag.Ok);
        }

        /// <summary>
        /// Send a command to the Relay to send the domain value to the record 4
        /// </summary>
        /// <returns></returns>
        private bool SendDomainRecord()
        {
            // Unlike the subdomain and version writes, this sets neither SendValue nor CellAddress
            // before executing ChangeDomainValue.
            if (mPresenter == null) return false;

            mPresenter.Execute(ExecuteCommandTag.ChangeDomainValue);
            if (mPresenter.TransferResult != OperationResultTag.Ok)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Send a command to the Relay to send the subdomain value to the record 8
        /// </summary>
        /// <returns></returns>
        private bool SendSubDomainRecord()
        {
            if (mPresenter == null) return false;

            // Uses the same index-minus-one mapping as SubDomainFromBox, but without its range
            // check. This path is reached through the "Get Curve Ref" button, which is enabled
            // only for index 1 or above.
            mPresenter.SendValue = (comboBoxCurveCharacteristic.SelectedIndex - 1).ToString();
            mPresenter.CellAddress = SUBDOMAIN_RECORD_ADDRESS;
            mPresenter.Execute(ExecuteCommandTag.ChangeSubDomainValue);
            if (mPresenter.TransferResult != OperationResultTag.Ok)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Send a command to the Relay to send the version value to the record 12
        /// </summary>
        /// <returns></returns>
        private bool SendVersionRecord()
        {
            if (mPresenter == null) return false;

            // The version written is always "1.0", which the conversion turns into the text "256".
            mPresenter.SendValue = ConvertVersionRecordFormatToInt("1.0").ToString();
            mPresenter.CellAddress = VERSION_RECORD_ADDRESS;
            mPresenter.Execute(ExecuteCommandTag.ChangeVersionValue);
            if (mPresenter.TransferResult != OperationResultTag.Ok)
            {
                return false;
            }
            return true;
        }
        
        /// <summary>
        /// Send the curve to the relay
        /// </summary>
        public int SendCurveToRelay()
        {
            // Sends the whole curve as one block. It returns 0 on success and -1 on any other
            // transfer result, and Send_Click reports success only for 0.
            mPresenter.Curve = Curve;
            mPresenter.Execute(ExecuteCommandTag.SendBlockTo);
            if (mPresenter.TransferResult != OperationResultTag.Ok)
            {
                return -1;
            }
            return 0;
        }
        #endregion
        #endregion
        #region Multi-linguism
        /// <summary>
        /// This method updates the form if the user changes the language of the software.
        /// </summary>
        /// <param name="rm">The resources with the language values</param>
        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(ResourceManager rm)
        {
            // Button and label texts come from the ResourceManager passed in. The grid row headers
            // and the combo entries are read through LanguageResources instead.
            buttonClose.Text = rm.GetString("&Cancel");
            buttonSend.Text = rm.GetString("&Send");
            this.labelCurveName.Text = rm.GetString("CurveName") + ":";
            this.labelCurveCharacteristic.Text = rm.GetString("&CurveCharacteristic") + ":";
            this.buttonUpload.Text = rm.GetString("&GetCurveRef");
            this.OfflineValue.HeaderText = rm.GetString("OfflineValue");
            this.OnlineValue.HeaderText = rm.GetString("OnlineValue");
            this.Text = rm.GetString("SendCurve");
            FillValuesToSubDomainControl();
            UpdateDataGridViewRecordsPresenter();
        }
        /// <summary>
        /// This method updates the Records grid with the new language.
        /// </summary>
        private void UpdateDataGridViewRecordsPresenter()
        {
            // Both rows must already exist; the constructor adds them before its first call to
            // ChangeLanguage.
            dataGridViewRecordsPresenter.Rows[ReferenceRowIndex].HeaderCell.Value = LanguageResources.GetString("Reference");
            dataGridViewRecordsPresenter.Rows[VersionRowIndex].HeaderCell.Value = LanguageResources.GetString("Version");
        }
        #endregion
        #region Windows Forms Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Correct way to prepare our form before it is closed and destroyed.
        /// </summary>
        /// <param name="disposing">If true, managed resources are released too.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer components, then the presenter through DisposeEx, and finally
            // the base form.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            this.DisposeEx(disposing);
            base.Dispose(disposing);
        }
        /// <summary>
        /// Creates the controls of the form and sets their layout and attributes.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelCurveName = new System.Windows.Forms.Label();
            this.labelCurveCharacteristic = new System.Windows.Forms.Label();
            this.textBoxCurveName = new System.Windows.Forms.TextBox();
            this.comboBoxCurveCharacteristic = new System.Windows.Forms.ComboBox();
            this.buttonUpload = new System.Windows.Forms.Button();
            this.dataGridViewRecordsPresenter = new System.Windows.Forms.DataGridView();
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonSend = new System.Windows.Forms.Button();
            this.dataSetCurvesParameters = new System.Data.DataSet();
            this.dataTableCurves = new System.Data.DataTable();
            this.dataColumnCurveAttribute = new System.Data.DataColumn();
            this.dataColumnSendingCurve = new System.Data.DataColumn();
            this.dataColumnConfigCurve = new System.Data.DataColumn();
            this.OfflineValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.OnlineValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewRecordsPresenter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataSetCurvesParameters)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataTableCurves)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.15528F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.84472F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80F));
            this.tableLayoutPanel1.Controls.Add(this.labelCurveName, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCurveCharacteristic, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxCurveName, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxCurveCharacteristic, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.buttonUpload, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.dataGridViewRecordsPresenter, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.buttonClose, 4, 5);
            this.tableLayoutPanel1.Controls.Add(this.buttonSend, 3, 5);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(521, 270);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // labelCurveName
            // 
            this.labelCurveName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.labelCurveName.AutoSize = true;
            this.labelCurveName.Location = new System.Drawing.Point(11, 16);
            this.labelCurveName.Name = "labelCurveName";
            this.labelCurveName.Size = new System.Drawing.Size(105, 13);
            this.labelCurveName.TabIndex = 0;
            this.labelCurveName.Text = "Curve Name:";
            this.labelCurveName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelCurveCharacteristic
            // 
            this.labelCurveCharacteristic.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.labelCurveCharacteristic.AutoSize = true;
            this.labelCurveCharacteristic.Location = new System.Drawing.Point(11, 44);
            this.labelCurveCharacteristic.Name = "labelCurveCharacteristic";
            this.labelCurveCharacteristic.Size = new System.Drawing.Size(105, 13);
            this.labelCurveCharacteristic.TabIndex = 2;
            this.labelCurveCharacteristic.Text = "Curve Characteristic:";
            this.labelCurveCharacteristic.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxCurveName
            // 
            this.textBoxCurveName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxCurveName.Location = new System.Drawing.Point(122, 13);
            this.textBoxCurveName.Name = "textBoxCurveName";
            this.textBoxCurveName.ReadOnly = true;
            this.textBoxCurveName.Size = new System.Drawing.Size(236, 20);
            this.textBoxCurveName.TabIndex = 1;
            // 
            // comboBoxCurveCharacteristic
            // 
            this.comboBoxCurveCharacteristic.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxCurveCharacteristic.FormattingEnabled = true;
            this.comboBoxCurveCharacteristic.Location = new System.Drawing.Point(122, 40);
            this.comboBoxCurveCharacteristic.Name = "comboBoxCurveCharacteristic";
            this.comboBoxCurveCharacteristic.Size = new System.Drawing.Size(236, 21);
            this.comboBoxCurveCharacteristic.TabIndex = 3;
            this.comboBoxCurveCharacteristic.SelectedIndexChanged += new System.EventHandler(this.comboBoxCurveCharacteristic_SelectedIndexChanged);
            // 
            // buttonUpload
            // 
            this.buttonUpload.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanel1.SetColumnSpan(this.buttonUpload, 2);
            this.buttonUpload.Location = new System.Drawing.Point(364, 39);
            this.buttonUpload.Name = "buttonUpload";
            this.buttonUpload.Size = new System.Drawing.Size(154, 23);
            this.buttonUpload.TabIndex = 4;
            this.buttonUpload.Text = "Get Curve Ref";
            this.buttonUpload.UseVisualStyleBackColor = true;
            this.buttonUpload.Click += new System.EventHandler(this.Upload_Click);
            // 
            // dataGridViewRecordsPresenter
            // 
            this.dataGridViewRecordsPresenter.AllowUserToAddRows = false;
            this.dataGridViewRecordsPresenter.AllowUserToDeleteRows = false;
            this.dataGridViewRecordsPresenter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewRecordsPresenter.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.OfflineValue,
            this.OnlineValue});
            this.tableLayoutPanel1.SetColumnSpan(this.dataGridViewRecordsPresenter, 4);
            this.dataGridViewRecordsPresenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewRecordsPresenter.Location = new System.Drawing.Point(11, 78);
            this.dataGridViewRecordsPresenter.Name = "dataGridViewRecordsPresenter";
            this.dataGridViewRecordsPresenter.Size = new System.Drawing.Size(507, 150);
            this.dataGridViewRecordsPresenter.TabIndex = 5;
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonClose.Location = new System.Drawing.Point(444, 234);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(74, 23);
            this.buttonClose.TabIndex = 7;
            this.buttonClose.Text = "Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Close_MouseClick);
            // 
            // buttonSend
            // 
            this.buttonSend.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.buttonSend.Location = new System.Drawing.Point(364, 234);
            this.buttonSend.Name = "buttonSend";
            this.buttonSend.Size = new System.Drawing.Size(74, 23);
            this.buttonSend.TabIndex = 6;
            this.buttonSend.Text = "Send";
            this.buttonSend.UseVisualStyleBackColor = true;
            this.buttonSend.Click += new System.EventHandler(this.Send_Click);
            // 
            // dataSetCurvesParameters
            // 
            this.dataSetCurvesParameters.DataSetName = "NewDataSet";
            this.dataSetCurvesParameters.Tables.AddRange(new System.Data.DataTable[] {
            this.dataTableCurves});
            // 
            // dataTableCurves
            // 
            this.dataTableCurves.Columns.AddRange(new System.Data.DataColumn[] {
            this.dataColumnCurveAttribute,
            this.dataColumnSendingCurve,
            this.dataColumnConfigCurve});
            this.dataTableCurves.Constraints.AddRange(new System.Data.Constraint[] {
            new System.Data.UniqueConstraint("Constraint1", new string[] {
                        "Curve Attribute"}, true)});
            this.dataTableCurves.Locale = new System.Globalization.CultureInfo("");
            this.dataTableCurves.PrimaryKey = new System.Data.DataColumn[] {
        this.dataColumnCurveAttribute};
            this.dataTableCurves.TableName = "Curves";
            // 
            // dataColumnCurveAttribute
            // 
            this.dataColumnCurveAttribute.AllowDBNull = false;
            this.dataColumnCurveAttribute.ColumnName = "Curve Attribute";
            this.dataColumnCurveAttribute.ReadOnly = true;
            // 
            // dataColumnSendingCurve
            // 
            this.dataColumnSendingCurve.ColumnName = "Setting Curve";
            this.dataColumnSendingCurve.ReadOnly = true;
            // 
            // dataColumnConfigCurve
            // 
            this.dataColumnConfigCurve.ColumnName = "Config Curve";
            this.dataColumnConfigCurve.ReadOnly = true;
            // 
            // OfflineValue
            // 
            this.OfflineValue.FillWeight = 120F;
            this.OfflineValue.HeaderText = "Offline Value";
            this.OfflineValue.Name = "OfflineValue";
            this.OfflineValue.ReadOnly = true;
            this.OfflineValue.Width = 120;
            // 
            // OnlineValue
            // 
            this.OnlineValue.FillWeight = 120F;
            this.OnlineValue.HeaderText = "Online Value";
            this.OnlineValue.Name = "OnlineValue";
            this.OnlineValue.ReadOnly = true;
            this.OnlineValue.Width = 120;
            // 
            // SendCurveForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonClose;
            this.ClientSize = new System.Drawing.Size(521, 270);
            this.Controls.Add(this.tableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(380, 250);
            this.Name = "SendCurveForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "SendCurveForm";
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewRecordsPresenter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataSetCurvesParameters)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataTableCurves)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// The constructor rejects a null curve, but this public setter accepts any value.
        /// Send_Click checks for null again before using it.
        /// </summary>
        public Curve Curve
        {
            get
            {
                return mCurve;
            }
            set
            {
                mCurve = value;
            }
        }
        /// <summary>
        /// Saved by StoreCurrentCurveParams and read back by RestoreCurrentCurveParams; it holds no
        /// value before the first send.
        /// </summary>
        private string CurveOriginalFileName
        {
            get
            {
                return mCurveOriginalFileName;
            }
            set
            {
                mCurveOriginalFileName = value;
            }
        }
        private string CurveOriginalFileDir
        {
            get
            {
                return mCurveOriginalFileDir;
            }
            set
            {
                mCurveOriginalFileDir = value;
            }
        }
        private Curve.CurveCreationMethod CurveOriginalCreationMethod
        {
            get
            {
                return mCurveOriginalCreationMethod;
            }
            set
            {
                mCurveOriginalCreationMethod = value;
            }
        }

        private TableLayoutPanel tableLayoutPanel1;
        private ComboBox comboBoxCurveCharacteristic;
        private Label labelCurveName;
        private TextBox textBoxCurveName;
        private Label labelCurveCharacteristic;
        private Button buttonClose;
        private DataSet dataSetCurvesParameters;
        private DataTable dataTableCurves;
        private DataColumn dataColumnCurveAttribute;
        private DataColumn dataColumnSendingCurve;
        private DataColumn dataColumnConfigCurve;
        private Button buttonUpload;
        private DataGridView dataGridViewRecordsPresenter;
        private Button buttonSend;
        private DataGridViewTextBoxColumn OfflineValue;
        private DataGridViewTextBoxColumn OnlineValue;
        /// <summary>
        /// These must match the order in which OfflineValue and OnlineValue are added to the grid's
        /// columns, at positions 0 and 1.
        /// </summary>
        public int OFFLINE_COLUMN_INDEX = 0;
        public int ONLINE_COLUMN_INDEX = 1;
        #endregion
    }
}

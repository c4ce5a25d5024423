/*
 * Serves the curve tool's views as one shared presenter that turns ExecuteCommandTag requests into
 * calls on a single UpcCommunication connection, reporting outcomes as OperationResultTag values
 * in TransferResult. OpenConnection creates and initialises that connection from CommSettings. The
 * cell, record and block commands all use the connection, so a successful open must come first.
 * Cell reads and writes go through CellAddress, SendValue and ReferenceByBF06, which are copied
 * into the connection on each call. Block transfers take their file paths and subdomain from Curve
 * and retry after a password is accepted. StayConnectionOpened keeps the connection across
 * requests until Dispose or an explicit close.
 */
using System;
using System.Windows.Forms;
using CommunicationsLib;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    ///     Manages the communication between different views, which will use this prebenter,
    ///     and the model. The methods in this class control the UpcCommunication class.
    /// </summary>
    public class CommunicationPresenter : IDisposable
    {
        /// <summary>
        /// Shared instance handed out by Instance; Dispose clears it, so the next Instance call
        /// builds a fresh presenter.
        /// </summary>
        private static CommunicationPresenter mPresenterInstance;
        private ConnectionParameters mCommunicSettings;

        /// <summary>
        /// Gets the presenter instance.
        /// </summary>
        /// <param name="parentView">The parent view.</param>
        /// <returns>Presenter instance</returns>
        public static CommunicationPresenter Instance(Form parentView)
        {
            if (mPresenterInstance == null)
            {
                mPresenterInstance = new CommunicationPresenter();
            }
            // The parent form is replaced on every call, so the most recent caller's window owns
            // the dialogs opened afterwards.
            mPresenterInstance.ParentForm = parentView;
            return mPresenterInstance;
        }

        /// <summary>
        /// Defaults to true, so cell addresses are taken relative to the BF06 cell value unless a
        /// caller turns this off.
        /// </summary>
        private bool mReferenceByBF06 = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="CommunicationPresenter"/> class.
        /// </summary>
        public CommunicationPresenter()
        {
            this.CommSettings = null;
        }

        /// <summary>
        /// Releases the communication instance. 
        /// Closes connection if oppened.
        /// </summary>
        public void Dispose()
        {
            // Forced to false first, because CloseConnection keeps an open connection while this
            // flag is set.
            this.StayConnectionOpened = false;
            this.CloseConnection();

            mPresenterInstance = null;
        }

        /// <summary>
        /// Gets the sub domain. Possible values
        /// relates to the definition of the device.
        /// </summary>
        /// <value>The sub domain.</value>
        public int SubDomain
        {
            get 
            {
                // Execute rejects a null Curve, so block transfers never receive -1;
                // UpcCommunication's subdomain setter would turn it into 0 anyway.
                if (Curve == null)
                {
                    return -1;
                }
                return Curve.SubDomain;
            }
        }

        /// <summary>
        /// Gets or sets the cell address.
        /// When referencing by BF06 is on, the address is relative to the value of the BF06 cell.
        /// </summary>
        /// <value>The cell address.</value>
        public UInt16 CellAddress
        { get; set; }

        /// <summary>
        /// Gets received cell value.
        /// </summary>
        /// <value>The received cell value.</value>
        public string ReceivedCellValue
        {
            get
            {
                // Empty while no connection exists; otherwise the text decoded from the last
                // successful cell read, which is cleared at the start of each Execute.
                if (TransferOperation == null)
                {
                    return string.Empty;
                }
                return TransferOperation.ReadValue;
            }
        }

        /// <summary>
        /// Gets or sets the send value.
        /// </summary>
        /// <value>The send value.</value>
        public string SendValue
        { get; set; }

        /// <summary>
        /// Gets or sets the curve.
        /// </summary>
        /// <value>The curve.</value>
        public Studio.Tools.CCT.Data.Curve Curve
        { get; set; }
        
        private Form ParentForm
        { get; set; }
        /// <summary>
        /// Created by OpenConnection and set to null by CloseConnection; commands that call into it
        /// throw NullReferenceException while it is null.
        /// </summary>
        private UpcCommunication TransferOperation
        { get; set; }
        public OperationResultTag TransferResult
        { get; protected set; }

        /// <summary>
        /// Gets or sets a value referencing the by bf 6 protection cell.
        /// </summary>
        /// <value><c>true</c> if reference by bf 6; otherwise, <c>false</c>.</value>
        public bool ReferenceByBF06
        {
            get { return mReferenceByBF06; }
            set { mReferenceByBF06 = value; }
        }

        /// <summary>
        /// Executes the communication request specified by the parameter.
        /// </summary>
        /// <param name="command">The command for the communication object.</param>
        public void Execute(ExecuteCommandTag command)
        {
            // Both are needed by every command; without them nothing runs and the result is
            // InvalidParameter.
            if ((Curve == null) || (ParentForm == null))
            {
                TransferResult = OperationResultTag.InvalidParameter;
                return;
            }

            TransferResult = OperationResultTag.Ok;
            if (TransferOperation != null)
            {
                // Clears the previous read, so ReceivedCellValue cannot show a stale value after a
                // failed read.
                TransferOperation.ReadValue_ResetToDefault();
            }
            switch (command)
            {
                case ExecuteCommandTag.OpenConnection:
                    // Returns at once, so the EUSERABORT check at the end does not apply;
                    // OpenConnection sets its own failure tags.
                    OpenConnection();
                    return;
                case ExecuteCommandTag.CloseConnection:
                    StayConnectionOpened = false;
                    CloseConnection();
                    // IsConnectionOpened stays true only when CloseConnection returned early
                    // because no TransferOperation existed; that case is reported as Failed.
                    if (IsConnectionOpened)
                    {
                        TransferResult = OperationResultTag.Failed;
                    }
                    break;
                case ExecuteCommandTag.ReceiveBlockFrom:
                    // Import reads the block into the curve's own file, while SendBlockTo below
                    // exports from the shadow curve's file.
                    BlockTransferExecute(CommunicationsLib.cCommsOperation.eOperation.comms_IMPORT,
                        Curve.FilePath);
                    break;
                case ExecuteCommandTag.ReceiveCellFrom:
                    ReceiveCellFrom();
                    break;
                case ExecuteCommandTag.SendCellTo:
                    DownloadCellTo();
                    break;
                case ExecuteCommandTag.SendBlockTo:
                    BlockTransferExecute(CommunicationsLib.cCommsOperation.eOperation.comms_EXPORT,
                        Curve.ShadowCurve.FilePath);
                    break;
                case ExecuteCommandTag.ChangeDomainValue:
                    // Writes the domain record only when the relay reports support for the CCT
                    // domain; any other answer becomes OperationNotSupported with no write.
                    TransferOperation.CheckDomainSupport();

                    if (TransferOperation.OperationResult == eResponseCode.ECOMMSOK)
                    {
                        TransferOperation.ChangeDomainRecordValue();
                    }
                    else
                    {
                        TransferResult = OperationResultTag.OperationNotSupported;
                    }
                    break;

                case ExecuteCommandTag.ChangeSubDomainValue:
                    // SendValue must parse as an Int32 or Convert throws. The connection then
                    // clamps values outside 0 to 3 to 0, so "7" writes subdomain 0.
                    TransferOperation.SubDomainValue = Convert.ToInt32(SendValue);
                    TransferOperation.ChangeSubDomainRecordValue();
                    break;

                case ExecuteCommandTag.ChangeVersionValue:
                    // SendValue must fit an Int16; the address is resolved with the connection's
                    // ReferenceByBF06 flag as last copied there by a cell or block command.
                    TransferOperation.ChangeVersionRecordValue(
                    Convert.ToInt16(SendValue));
                    break;
                case ExecuteCommandTag.ChangeReferenceRecord:
                    // Writes SendValue to the reference record, always relative to BF06. It
                    // returns early, so the outcome is judged from the connection's
                    // OperationResult instead of the shared check below.
                    ChangeReferenceRecord();
                    if (TransferOperation.OperationResult != eResponseCode.ECOMMSOK)
                    {
                        TransferResult = OperationResultTag.Failed;
                    }
                    return;
                default:
                    TransferResult = OperationResultTag.OperationNotSupported;
                    break;
            }

            // Cell and record commands leave TransferResult at Ok, so their failure shows up here;
            // only EUSERABORT is turned into Failed.
            if ((TransferResult == OperationResultTag.Ok)
                && (TransferOperation != null)
                && (TransferOperation.OperationResult == eResponseCode.EUSERABORT))
            {
                TransferResult = OperationResultTag.Failed;
            }
        }

        private int ReadVersion()
        {
            int result = 
               ReadCellReferencedByBF06
                  (UpcCommunication.VERSION_ADDRESS);
            if (result != 0)
            {
               Curve.Version = string.Empty;
               return -1;
            }
            Curve.Version = ReceivedCellValue;
            return 0;
        }

        private int ReadModelNumber()
        {
           int result =
              ReadCellAddressedDirectly(6);
           if (result != 0)
           {
              Curve.Model = string.Empty;
              return -1;
           }
           Curve.Model = ReceivedCellValue;
           return 0;
        }

        /// <summary>
        /// Any non-zero result from the write is collapsed to -1; Execute does not use this return
        /// value.
        /// </summary>
        private int ChangeReferenceRecord()
        {
            int result =
                WriteCellReferencedByBF06
                   (UpcCommunication.REFERENCE_ADDRESS);
            switch (result)
            {
                case 0:
                    break;
                default:
                    result = -1;
                    break;
            }
            return result;
        }

        private int ReadCellAddressedDirectly(ushort cellDirectAddress)
        {
           return ReadCell(cellDirectAddress, false);
        }

        private int ReadCellReferencedByBF06(ushort cellAddress)
        {
            return ReadCell(cellAddress, true);
        }
        
        private int ReadCell(ushort cellAddress, bool byBF06)
        {
            this.CellAddress = cellAddress;
            bool tmpReferenceByBF06 = ReferenceByBF06;
            ReferenceByBF06 = byBF06;
            ReceiveCellFrom();
            ReferenceByBF06 = tmpReferenceByBF06;
            if (TransferResult != OperationResultTag.Ok)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Forces BF06-relative addressing for the write and then restores the caller's flag, so
        /// the presenter's ReferenceByBF06 setting is unchanged. Example: with BF06 reading 256,
        /// REFERENCE_ADDRESS 0x18 is written at 280.
        /// </summary>
        private int WriteCellReferencedByBF06(ushort cellAddress)
        {
            this.CellAddress = cellAddress;
            bool tmpReferenceByBF06 = ReferenceByBF06;
            ReferenceByBF06 = true;
            this.DownloadCellTo();
            ReferenceByBF06 = tmpReferenceByBF06;
            if (TransferResult != OperationResultTag.Ok)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the 
        /// connection to the device is established.
        /// </summary>
        /// <value><c>true</c> if connection is opened; otherwise, <c>false</c>.</value>
        public bool IsConnectionOpened
        { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether stay connection opened
        /// between each communication request.
        /// </summary>
        /// <value>
        ///   <c>true</c> if connection stays opened; otherwise, <c>false</c>.
        /// </value>
        public bool StayConnectionOpened
        { get; set; }

        /// <summary>
        /// Gets or sets the communication settings.
        /// </summary>
        /// <value>The communication settings.</value>
        public ConnectionParameters CommSettings
        {
            get { return mCommunicSettings; }
            set { mCommunicSettings = value; }
        }

        /// <summary>
        /// Does nothing if already open. On failed initialise it maps the Courier code to a result
        /// tag and releases the instance; an exception gives InitializationFailed and releases it
        /// too.
        /// </summary>
        protected void OpenConnection()
        {
            bool bInitOK = false;
            if (IsConnectionOpened)
            {
                return;
            }
            try
            {
                // Each open builds a new COURIER connection, whose Initialise reads the BF06 cell
                // once the base initialisation succeeds.
                TransferOperation = new UpcCommunication(ParentForm,
                    cCommsOperation.PRODUCT_TYPE.COURIER);

                if (TransferOperation == null)
                {
                    return;
                }

                // Courier object gets settings
                TransferOperation.CommSettings = CommSettings;

                bInitOK = TransferOperation.Initialise();
                if (!bInitOK)
                {
                    eResponseCode error = TransferOperation.OperationResult;
                    switch (error)
                    {
                        case eResponseCode.EPASSWORD_ENTRY_CANCELLED:
                            TransferResult = OperationResultTag.OperationCanceled;
                            break;
                        case eResponseCode.EUNSUPPORTED_IED:
                            TransferResult = OperationResultTag.NoDeviceConnection;
                            break;
                        case eResponseCode.EPASSWORD_WAIT_AT_LEAST_60S:
                            TransferResult = OperationResultTag.RelayBlocked;
                            break;
                        default:
                            TransferResult = OperationResultTag.InitializationFailed;
                            break;
                    }

                    // IsConnectionOpened is still false here, so CloseConnection disposes the
                    // partly initialised connection and releases its courier instance.
                    CloseConnection();
                }
            }
            catch (Exception)
            {
                TransferResult = OperationResultTag.InitializationFailed;
                CloseConnection();
            }
            if (bInitOK)
            {
                // Set only here, after success, which lets a later OpenConnection return early and
                // a later CloseConnection honour StayConnectionOpened.
                IsConnectionOpened = true;   
            }
            return;
        }

        public void CloseConnection()
        {
            // && binds tighter than ||, so the method returns when an open connection should stay
            // open or when there is nothing to close. Example: an open connection with
            // StayConnectionOpened false is disposed; with it true, the connection is kept.
            if (IsConnectionOpened
                && StayConnectionOpened
                || (TransferOperation == null))
            {
                return;
            }
            try
            {
                // Disposing lowers the courier reference count and frees the instance at zero;
                // errors here are ignored so that the fields below are always reset.
                TransferOperation.Dispose();
            }
            catch (Exception)
            { }
            TransferOperation = null;
            IsConnectionOpened = false;
        }

        private void ReceiveCellFrom()
        {
            // Copies the addressing mode first because the connection keeps its own flag. With
            // BF06 reading 256 and CellAddress 0x0C, the read goes to 268, and the decoded text
            // appears in ReceivedCellValue.
            TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            TransferOperation.ReadCellValue(this.CellAddress);
        }
        private void DownloadCellTo()
        {
            // Sends SendValue as a string-typed Courier value whose length is the string's length,
            // at CellAddress resolved the same way as for reads.
            TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            TransferOperation.ChangeCellValue(this.CellAddress, this.SendValue);
        }

        /// <summary>
        /// Blocks the transfer execute.
        /// </summary>
        /// <param name="eOperation">The e operation.</param>
        /// <param name="filePath">The file path.</param>
        private void BlockTransferExecute(CommunicationsLib.cCommsOperation.eOperation
            eOperation, string filePath)
        {
            // The curve's subdomain, the operation and the path are pushed into the connection
            // before the transfer, because its Execute reads them from there.
            TransferOperation.SubDomainValue = this.SubDomain;
            TransferOperation.Operation = eOperation;
            TransferOperation.FilePath = filePath;
            TransferOperation.ReferenceByBF06 = this.ReferenceByBF06;
            TransferResult = OperationResultTag.Ok;

            // Repeats the transfer for as long as a password prompt is accepted. Example: the
            // first pass reports a password error, the dialog returns ECOMMSOK giving
            // PasswordEntered, and the loop retries. A cancelled dialog gives OperationCanceled
            // and any other answer gives InvalidParameter, and either one ends the loop.
            do
            {
                this.TransferOperationExecute(TransferOperation);
                if (TransferResult == OperationResultTag.PasswordRequired)
                {
                    eResponseCode passwordEntryResult = TransferOperation.Enter_Password();
                    this.DecodeResultCodeOfPasswordEntering(passwordEntryResult);
                }
            } while ((TransferResult == OperationResultTag.PasswordEntered));
        }
        private void TransferOperationExecute(UpcCommunication upcCommunication)
        {
            if (upcCommunication == null)
            {
                TransferResult = OperationResultTag.InvalidParameter;
            }
            upcCommunication.Execute();

            // ECOMMSOK maps to Ok and EPASSWORD_ERROR to PasswordRequired; everything else,
            // including EEXTERNAL_INITIALIZE_RESULT left by an Execute that did not run, maps to
            // Failed.
            switch (upcCommunication.OperationResult)
            {
                case eResponseCode.ECOMMSOK:
                    TransferResult = OperationResultTag.Ok;
                    break;
                case eResponseCode.EUSERABORT:
                case eResponseCode.EEXTERNAL_INITIALIZE_RESULT:
                    TransferResult = OperationResultTag.Failed;
                    break;
                case eResponseCode.EPASSWORD_ERROR:
                    TransferResult = OperationResultTag.PasswordRequired;
                    break;
                default:
                    TransferResult = OperationResultTag.Failed;
                    break;
            }
        }

        /// <summary>
        /// Turns the password dialog's result into the tag that decides whether
        /// BlockTransferExecute loops again; only ECOMMSOK continues the loop.
        /// </summary>
        private void DecodeResultCodeOfPasswordEntering(eResponseCode responseCode)
        {
            switch (responseCode)
            {
                case eResponseCode.ECOMMSOK:
                    TransferResult = OperationResultTag.PasswordEntered;
                    break;
                case eResponseCode.EPASSWORD_ENTRY_CANCELLED:
                    TransferResult = OperationResultTag.OperationCanceled;
                    break;
                default:
                    TransferResult = OperationResultTag.InvalidParameter;
                    break;
            }
        }
    }// CommunicationPresenter
}

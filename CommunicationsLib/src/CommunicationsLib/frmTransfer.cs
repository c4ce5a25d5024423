using System;
using System.IO;
using System.Windows.Forms;
using c32cs_net_wrapper;
using UserCurveTool.Languages;

namespace CommunicationsLib
{
    /// <summary>
    /// Runs one block transfer on the courier instance and shows its progress. eUPLOAD sends the
    /// file to the device (a Courier block download), eDOWNLOAD extracts the device's block into
    /// the file (a Courier block upload). The form closes itself when the request answers and
    /// leaves the outcome in TransferResult.
    /// </summary>
    public class frmTransfer : Form
    {
        public enum eTransferType
        {
            eUPLOAD,
            eDOWNLOAD
        }

        /// <summary>
        /// Courier answer to a write that needs a password first.
        /// </summary>
        private const long ERR_NO_PASSWORD = 0x611;

        private string mFilePath;
        private eTransferType mTransferType;
        private int mDomain;
        private int mSubDomain;
        private cCourierInstance mCourierInstance;
        private int mIEDAddress;
        private c32cs.Ic32cs_Request mRequest;

        private Label labelInfo;
        private ProgressBar progressBar;

        public eResponseCode TransferResult { get; private set; }

        public frmTransfer(string filePath, eTransferType transferType, int domain, int subDomain, cCourierInstance courierInstance, int iedAddress)
        {
            mFilePath = filePath;
            mTransferType = transferType;
            mDomain = domain;
            mSubDomain = subDomain;
            mCourierInstance = courierInstance;
            mIEDAddress = iedAddress;
            TransferResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;
            InitializeComponent();
            ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// Builds the request. False, with TransferResult EUSERABORT, when there is no open
        /// instance, no file name, or no file to send.
        /// </summary>
        public bool PerformPreProcessing()
        {
            if (mCourierInstance == null || mCourierInstance.C32CSInstance == null || string.IsNullOrEmpty(mFilePath)
                || (mTransferType == eTransferType.eUPLOAD && !File.Exists(mFilePath)))
            {
                TransferResult = eResponseCode.EUSERABORT;
                return false;
            }

            if (mTransferType == eTransferType.eUPLOAD)
            {
                mRequest = new c32cs_Block_transfer_download("Block Transfer Download", Convert.ToByte(mIEDAddress), mFilePath,
                    (uint)mDomain, (uint)mSubDomain, c32cs_block_transfer.Transfer_mode.Generic);
            }
            else
            {
                mRequest = new c32cs_Block_transfer_upload("Block Transfer Upload", Convert.ToByte(mIEDAddress), mFilePath,
                    (uint)mDomain, (uint)mSubDomain, c32cs_block_transfer.Transfer_mode.Generic);
            }
            mRequest.Response += Request_Response;
            ((c32cs.Ic32cs_Progress)mRequest).Progress += Request_Progress;
            return true;
        }

        /// <summary>
        /// The request is queued once the form is on screen, so its answers always find a window
        /// to close.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            object request = mRequest;
            mCourierInstance.C32CSInstance.Add_request(ref request);
        }

        private void Request_Progress(object pOwner, c32cs_progress_data pProgressData)
        {
            BeginInvoke(new MethodInvoker(() =>
            {
                progressBar.Maximum = (int)pProgressData.Total_number_of_steps;
                progressBar.Value = Math.Min((int)pProgressData.Current_step, progressBar.Maximum);
            }));
        }

        private void Request_Response(object pOwner, c32cs_data pData, bool pResult)
        {
            if (pResult)
                TransferResult = eResponseCode.ECOMMSOK;
            else if (pData != null && pData.c32cs_response_code == ERR_NO_PASSWORD)
                TransferResult = eResponseCode.EPASSWORD_ERROR;
            else
                TransferResult = eResponseCode.EUSERABORT;

            BeginInvoke(new MethodInvoker(() =>
            {
                DialogResult = pResult ? DialogResult.OK : DialogResult.Abort;
                Close();
            }));
        }

        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            if (rm == null)
                return;
            this.Text = rm.GetString(mTransferType == eTransferType.eUPLOAD ? "SendingToRelay" : "ExtractingFromRelay");
            this.labelInfo.Text = rm.GetString("PleaseWait");
        }

        private void InitializeComponent()
        {
            this.labelInfo = new Label();
            this.progressBar = new ProgressBar();
            this.SuspendLayout();
            //
            // labelInfo
            //
            this.labelInfo.AutoSize = true;
            this.labelInfo.Location = new System.Drawing.Point(12, 12);
            this.labelInfo.Name = "labelInfo";
            //
            // progressBar
            //
            this.progressBar.Location = new System.Drawing.Point(12, 36);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(296, 20);
            //
            // frmTransfer
            //
            this.ClientSize = new System.Drawing.Size(320, 70);
            this.ControlBox = false;
            this.Controls.Add(this.labelInfo);
            this.Controls.Add(this.progressBar);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "frmTransfer";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}

/*
 * Drives a Courier-protocol session with a relay. Initialise creates a reference-counted courier
 * instance from CommSettings and reads the device address. It then asks the subclass whether the
 * relay has a cyber-security cell, and either checks compatibility silently or falls back to
 * password entry followed by a compatibility check with error dialogs. Only a successful
 * Initialise lets Execute run an import or export, which it hands to a modal transfer form
 * together with the file path, domain, subdomain, courier instance and address. Results go to
 * OperationResult, and only the COURIER product type is handled. CommSettings must be set before
 * Initialise, and Dispose releases the courier instance.
 */
using System;
using System.IO.Ports;
using System.Threading;
using System.Windows.Forms;
using CommunicationsLib;
using Studio.Tools.CCT.Communication.Interface;
using UserCurveTool.Languages;
using c32cs_net_wrapper;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// Try_CyberCell_Courier throws in this class and must be overridden, as UpcCommunication does
    /// by reading the cyber cell; DomainValue and SubDomainValue are virtual so subclasses can
    /// supply their own values.
    /// </summary>
    internal class CommsOperationAsIEDTool
        : cCommand, IDisposable, ICommsOperationExtended, ICommsOperation
    {
        /// <summary>
        /// Holds the exception message from a failed courier instance creation, shown as the text
        /// of the warning dialog in Initialise_Courier.
        /// </summary>
        private string ErrorAdditionalMessage { get; set; }

        /// <summary>
        /// Outcome of CreateC32CSInstance; any value other than Ok makes the Courier initialisation
        /// abort with EUSERABORT.
        /// </summary>
        public enum eError
        {
            Ok = 0,
            CannotCreateCourierInstance = 1
        }

        /// <summary>
        /// Owner window for the password dialog and the transfer form.
        /// </summary>
        private Form m_OwnerForm;
        #region CSE properties

        private static EventWaitHandle mWaitOfIedTransfer = new EventWaitHandle(false, EventResetMode.AutoReset);

        protected EventWaitHandle WaitOnTransferResults
        {
            get { return mWaitOfIedTransfer; }
        }

        /// <summary>
        /// Default buffer source; with EEPROM the base SubDomainValue yields 1.
        /// </summary>
        private cCommsOperation.eUploadBufferSource m_UploadSrcBuffer = cCommsOperation.eUploadBufferSource.ipsc_BUFFER_EEPROM;

        #endregion


        #region Public properties

        public cCommsOperation.eOperation Operation { get; set; }
        public string FilePath { get; set; }

        /// <summary>
        /// Gets or sets the operation result.
        /// </summary>
        /// <value>The operation result.</value>
        public eResponseCode OperationResult { get; protected set; }

        /// <summary>
        /// Subclasses may set the buffer source, but only this class reads it, in SubDomainValue.
        /// </summary>
        protected cCommsOperation.eUploadBufferSource UploadBufferSource
        {
            private get { return m_UploadSrcBuffer; }
            set
            {
                m_UploadSrcBuffer = value;
            }
        }

        #endregion

        protected int m_IEDAddress;
        private cCommsOperation.PRODUCT_TYPE m_ProductType;
        /// <summary>
        /// Set only by Initialise, and true only when it ended with ECOMMSOK; Execute does nothing
        /// while it is false.
        /// </summary>
        protected bool m_InitOK = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="CommsOperationAsIEDTool"/> class.
        /// </summary>
        /// <param name="OwnerForm">The owner form.</param>
        /// <param name="ProductType">Type of the product.</param>
        public CommsOperationAsIEDTool(Form OwnerForm, cCommsOperation.PRODUCT_TYPE ProductType)
        {
            m_OwnerForm = OwnerForm;
            m_ProductType = ProductType;
            CyberCellExists = false;
            FilePath = string.Empty;
            Operation = default(cCommsOperation.eOperation);
            ErrorAdditionalMessage = string.Empty;
        }

        /// <summary>
        /// Resolves the product type, runs the Courier initialisation and records its code in
        /// OperationResult. Get_IED_type always returns UNKNOWN, so an UNKNOWN type stays unknown
        /// and, like every non-COURIER type, ends in NotImplementedException instead of a false
        /// return.
        /// </summary>
        public virtual bool Initialise()
        {
            eResponseCode eResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;

            if (m_ProductType == cCommsOperation.PRODUCT_TYPE.UNKNOWN)
            {
                m_ProductType = Get_IED_type();
            }

            if ( m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER )
            {
                eResult = Initialise_Courier();
            }
            else
            {
                throw new NotImplementedException(
                   LanguageResources.GetString("IEDNotSupported"));
            }

            OperationResult = eResult;
            m_InitOK = eResult == eResponseCode.ECOMMSOK;

            return m_InitOK;
        }

        /// <summary>
        /// Returns EUSERABORT when settings are missing or instance creation fails, the latter
        /// after a warning dialog. Otherwise it probes the cyber cell, and a relay that has one
        /// gets a silent compatibility check. If that check fails or the cell is absent, the
        /// password is asked for and compatibility is checked again, this time with error dialogs.
        /// Example: no cyber cell gives EUSERABORT, Enter_Password then returns ECOMMSOK, and
        /// CheckCompatibility decides between ECOMMSOK and EUSERABORT.
        /// </summary>
        private eResponseCode Initialise_Courier()
        {
            eResponseCode eResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;
            //Create C32 instance
            if (CommSettings == null)
                return eResponseCode.EUSERABORT;

            eError eCreateResult = CreateC32CSInstance();
            string errMsg = string.Empty;
            switch (eCreateResult)
            {
                case eError.CannotCreateCourierInstance:
                    errMsg = ErrorAdditionalMessage;
                    break;
                case eError.Ok:
                default:
                    break;
            }

            if (eCreateResult != eError.Ok)
            {
                MessageBox.Show(
                    errMsg,
                    LanguageResources.GetString("CannotCreateCourierInstance"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return eResponseCode.EUSERABORT;
            }


            // DeviceAddressCustom throws on null settings, which the check above already rules
            // out; if the address were invalid, eResult would stay EEXTERNAL_INITIALIZE_RESULT and
            // Initialise would report failure.
            DeviceAddressCustom devAddress = new DeviceAddressCustom(CommSettings);
            if (devAddress.AddressValid)
            {
                m_IEDAddress = devAddress.IEDAddress;
                // Virtual probe that sets CyberCellExists; the base version throws, so a subclass
                // has to override it.
                Try_CyberCell_Courier();
                if (CyberCellExists)
                {
                    eResult = (Check_compatibility(false)) ? eResponseCode.ECOMMSOK : eResponseCode.EUSERABORT;
                }
                else
                {
                    eResult = eResponseCode.EUSERABORT;
                }

                if (eResult == eResponseCode.EUSERABORT)
                {
                    eResult = Enter_Password(devAddress.IEDAddress);
                    if (eResult == eResponseCode.ECOMMSOK)
                    {
                        eResult = (CheckCompatibility()) ? eResponseCode.ECOMMSOK : eResponseCode.EUSERABORT;
                    }
                }
            }
            return eResult;
        }

        /// <summary>
        /// Runs the password dialog for the given address and copies CyberCellExists in both
        /// directions, so the dialog starts from the probed state and any change it makes is kept.
        /// Non-COURIER types throw NotSupportedException.
        /// </summary>
        private eResponseCode Enter_Password(int iedAddress)
        {
            eResponseCode eResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;
            cHandlePasswordEntry passwordEntry;

            switch (m_ProductType)
            {
                case cCommsOperation.PRODUCT_TYPE.COURIER:
                    passwordEntry = 
                      new cHandlePasswordEntry(this.CourierInstance, iedAddress, m_OwnerForm);
                    passwordEntry.CyberCellExists = this.CyberCellExists;
                    break;

                default:
                    throw new NotSupportedException(
                      LanguageResources.GetString("NotSupportedRelayType"));
            }
            if (passwordEntry != null)
            {
                passwordEntry.Execute();
                eResult = passwordEntry.PasswordEntryResult;
                this.CyberCellExists = passwordEntry.CyberCellExists;
            }
            else
                eResult = eResponseCode.EUSERABORT;

            return eResult;
        }

        /// <summary>
        /// Entry point for retrying the password after a transfer reports a password error; the
        /// address comes straight from CommSettings, which must be non-null.
        /// </summary>
        public eResponseCode Enter_Password()
        {
            return Enter_Password(CommSettings.DeviceAddress);
        }

        private bool CheckCompatibility()
        {
            return Check_compatibility(true);
        }

        /// <summary>
        /// Asks the relay, through CompatiableDevice, whether it supports the CCT domain, and waits
        /// up to 120 seconds for the reply. With showMessage, a false result shows one of two error
        /// texts chosen by CyberCellExists. Any exception from the query is shown in an error
        /// dialog and turns the result into false. A null courier instance makes the
        /// CompatiableDevice constructor throw before the try block.
        /// </summary>
        private bool Check_compatibility(bool showMessage)
        {
            CompatiableDevice device = null;
            bool result = false;
            if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
            {
                device = new CompatiableDevice(CourierInstance, m_IEDAddress);
            }
            else
            {
                throw new NotSupportedException("Not supported relay type.");
            }

            try
            {
                if (device != null)
                {
                    device.Execute();
                    result = device.IsCompatiable;
                }
                

                if (showMessage)
                {
                    if (CyberCellExists)
                    {
                        if (!result)
                        {
                            MessageBox.Show(LanguageResources.GetString("DeviceIsCyberSecurityButDoesNotSupportIEC61805Standard")
                                , LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    else
                    {
                        if (!result)
                        {
                            MessageBox.Show(LanguageResources.GetString("DeviceDoesNotSupportIEC61850Standard")
                                , LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message
                                , LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// In descendant must be implemented the checking
        /// that relay supports cyber security mechanism
        /// </summary>
        protected virtual void Try_CyberCell_Courier()
        {
            throw new NotImplementedException("The CommsOperationAsIEDTool.Try_CyberCell_Courier() is not implemented.");
        }

        private cCommsOperation.PRODUCT_TYPE Get_IED_type()
        {
            return cCommsOperation.PRODUCT_TYPE.UNKNOWN;
        }

        #region Public properties
        /// <summary>
        /// Gets or sets Courier instance.
        /// </summary>
        /// <value>Created courier instance.</value>
        private cCourierInstance CourierInstance
        { get; set; }

        /// <summary>
        /// Gives subclasses the c32cs engine for queueing requests; null before Initialise and
        /// after the last release of the courier instance.
        /// </summary>
        protected c32cs C32CsInstance
        {
            get
            {
                if (CourierInstance != null)
                {
                    return CourierInstance.C32CSInstance;
                }
                return null;
            }
        }

        /// <summary>
        /// Must be set before Initialise; a null value makes the Courier initialisation return
        /// EUSERABORT.
        /// </summary>
        public ConnectionParameters CommSettings
        { get; set; }
        #endregion

        #region Courier private methods

        /// <summary>
        /// Reference count for CourierInstance: each Create call adds one, whether it succeeds or
        /// fails, and each Release subtracts one, disposing the instance at zero.
        /// </summary>
        private int m_SharedCount = 0;

        /// <summary>
        /// Only the call that finds the count at 0 builds the courier instance and starts it with
        /// CommSettings; later calls share it. Example: Initialise run twice gives a count of 2 and
        /// one instance, and the first release only lowers the count to 1.
        /// </summary>
        private eError CreateC32CSInstance()
        {
            eError result = eError.Ok;
            if (m_SharedCount == 0)
            {
                CourierInstance = new cCourierInstance();
                try
                {
                    CourierInstance.Execute(CommSettings);
                }
                catch (Exception ex)
                {
                    ErrorAdditionalMessage = ex.Message;
                    result = eError.CannotCreateCourierInstance;
                }
            }
            m_SharedCount++;
            return result;
        }

        /// <summary>
        /// Disposes the instance when the count drops to zero; a Release without a Create before
        /// it does nothing.
        /// </summary>
        private void ReleaseC32CSInstance()
        {
            if (m_SharedCount <= 0)
            {
                return;
            }
            m_SharedCount--;
            if (m_SharedCount <= 0)
            {
                CourierInstance.Dispose();
                CourierInstance = null;
            }
        }
        #endregion
        #region IDisposable Support
        private bool disposedValue = false;
        /// <summary>
        /// Releases the courier instance only on explicit disposal of a COURIER object;
        /// disposedValue turns any later call into a no-op, so each object drops the count at most
        /// once.
        /// </summary>
        protected void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
                    {
                        ReleaseC32CSInstance();
                    }
                }
            }
            this.disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);

            // Not needed, because no destructor.
            GC.SuppressFinalize(this);
        }
        #endregion

        #region Sequential order with callback functions
        /// <summary>
        /// OperationResult is reset first, so a failed initialisation or an operation other than
        /// import or export leaves EEXTERNAL_INITIALIZE_RESULT. Import maps to a download transfer
        /// and export to an upload.
        /// </summary>
        public void Execute()
        {
            OperationResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;
            if (m_InitOK)
            {
                switch (this.Operation)
                {
                    case cCommsOperation.eOperation.comms_IMPORT:
                        this.OperationResult = CallTransferOperation(frmTransfer.eTransferType.eDOWNLOAD);
                        break;
                    case cCommsOperation.eOperation.comms_EXPORT:
                        this.OperationResult = CallTransferOperation(frmTransfer.eTransferType.eUPLOAD);
                        break;
                }
            }
        }

        /// <summary>
        /// Opens the transfer form modally only if its pre-processing passes, but reads
        /// TransferResult either way. Any exception is shown in an error dialog and reported as
        /// EUSERABORT; non-COURIER types return EEXTERNAL_INITIALIZE_RESULT without doing anything.
        /// </summary>
        private eResponseCode CallTransferOperation(frmTransfer.eTransferType transferType)
        {
            eResponseCode eResult = eResponseCode.EEXTERNAL_INITIALIZE_RESULT;
            if (m_ProductType == cCommsOperation.PRODUCT_TYPE.COURIER)
            {
                try
                {
                    frmTransfer frmTransferAdvert = new frmTransfer(FilePath,
                        transferType
                      , DomainValue, SubDomainValue
                      , this.CourierInstance, m_IEDAddress);
                    frmTransferAdvert.Owner = m_OwnerForm;
                    if (frmTransferAdvert.PerformPreProcessing())
                    {
                        frmTransferAdvert.ShowDialog();
                    }
                    eResult = frmTransferAdvert.TransferResult;
                    frmTransferAdvert.Dispose();
                }
                catch (Exception ex)
                { 
                    MessageBox.Show(ex.Message
                                    , LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    eResult = eResponseCode.EUSERABORT;
                }
            }
            return eResult;
        }
        #endregion

        /// <summary>
        /// Domain code handed to the transfer form; UpcCommunication overrides it with
        /// DOMAIN_CCT_VALUE (6).
        /// </summary>
        public virtual int DomainValue
        {
            get
            {
                return 5;
            }
        }
        /// <summary>
        /// Derived from UploadBufferSource: EEPROM gives 1, while ADVERT and any other value give
        /// 0. The setter throws here, so only subclasses that override it accept writes, such as
        /// UpcCommunication with its 0 to 3 range.
        /// </summary>
        public virtual int SubDomainValue
        {
            get
            {
                int result = 0;
                switch (UploadBufferSource)
                {
                    case cCommsOperation.eUploadBufferSource.ipsc_BUFFER_EEPROM:
                        result = 1;
                        break;
                    case cCommsOperation.eUploadBufferSource.ipsc_BUFFER_ADVERT:
                    default:
                        result = 0;
                        break;
                }
                return result;
            }
            set
            {
                throw new NotSupportedException("SubDomain setter is not supported by the CommsOperationAsIEDTool class.\n");
            }
        }

        /// <summary>
        /// This property is true, if Relay supports cyber security.
        /// </summary>
        /// <value><c>true</c> if cyber cell exists; otherwise, <c>false</c>.</value>
        public bool CyberCellExists
        { get; set; }
    }// CommsOperationAsIEDTool
}

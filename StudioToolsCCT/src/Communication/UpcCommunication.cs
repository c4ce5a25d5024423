using System;
using System.Threading;
using System.Windows.Forms;
using CommunicationsLib;
using c32cs_net_wrapper;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// Wrapper for the CommsOperationAsIEDTool class.
    /// By using this class is easier to communicate with the device.
    /// </summary>
    internal class UpcCommunication : CommsOperationAsIEDTool
    {
        public const string CHANGING_CELL_PROCEDURE_NAME = "Changing cell";
        public const string READING_CELL_PROCEDURE_NAME = "Reading cell";
        public const string DOMAIN_SUPPORT_PROCEDURE_NAME = "Domain support";

        /// <summary>
        /// Relative cell addresses. When ReferenceByBF06 is on, they are offset by the value read
        /// from cell BF06.
        /// </summary>
        public const ushort BF06_CELL_ADDRESS = 0xBF06;
        public const ushort CYBER_CELL_ADDRESS = 0xDF;
        public const ushort DOMAIN_ADDRESS = 0x04;
        public const ushort SUBDOMAIN_ADDRESS = 0x08;
        public const ushort VERSION_ADDRESS = 0x0c;
        public const ushort REFERENCE_ADDRESS = 0x18;

        /// <summary>
        /// Courier response code that becomes EPASSWORD_ERROR, which lets the presenter prompt for
        /// a password and retry.
        /// </summary>
        public const int ERR_NO_PASSWORD = 0x0611;

        public const int DOMAIN_CCT_VALUE = 6;
        public const int SUBDOMAIN_DEFAULT_VALUE = 0;

        private Semaphore mSemaphore;

        /// <summary>
        /// Value read from the BF06 cell, used as the base of the relative addresses.
        /// </summary>
        private ushort mBF06CellValue = 0;

        private int mSubDomain = SUBDOMAIN_DEFAULT_VALUE;

        /// <summary>
        /// Initializes a new instance of the <see cref="UpcCommunication"/> class.
        /// </summary>
        /// <param name="OwnerForm">The owner form.</param>
        /// <param name="ProductType">Type of the product.</param>
        public UpcCommunication(Form OwnerForm, cCommsOperation.PRODUCT_TYPE ProductType) :
            base(OwnerForm, ProductType)
        {
            // Starts at 0 with a maximum of 1. CallRequest blocks on it until request_Response
            // releases it, so only one request is in flight at a time.
            mSemaphore = new Semaphore(0, 1);
        }

        /// <summary>
        /// Initialise this instance.
        /// </summary>
        /// <returns><c>true</c>; if initialise start standard way.
        /// <c>false</c>; otherwise.</returns>
        public override bool Initialise()
        {
            if (base.Initialise())
            {
                // Reads BF06 only after a successful base initialise. This happens while
                // mBF06CellValue is still 0, so the address 0xBF06 stays unchanged even when
                // ReferenceByBF06 is on.
                ReadBF06Cell();
            }
            return m_InitOK;
        }

        private Semaphore Semaphore
        {
            get { return mSemaphore; }
        }

        public byte IEDAddressAsByte
        {
            get
            {
                // Convert.ToByte throws OverflowException for addresses outside 0 to 255;
                // ReadCellValue and CheckDomainSupport catch that.
                return Convert.ToByte(this.m_IEDAddress);
            }
        }

        private string mReadValue = string.Empty;
        public string ReadValue
        {
            get
            {
                return mReadValue;
            }
            private set
            {
                mReadValue = value;
            }
        }

        public void ReadValue_ResetToDefault()
        {
            mReadValue = string.Empty;
        }

        private void ReadBF06Cell()
        {
            // BF06 is read at its own address, and a failed read leaves no earlier value to parse.
            mBF06CellValue = 0;
            this.ReadValue_ResetToDefault();
            this.ReadCellValue(BF06_CELL_ADDRESS);
            try
            {
                // A read failure or a value that does not parse leaves the base at 0, so relative
                // addresses are then used as they are.
                mBF06CellValue = Convert.ToUInt16(this.ReadValue);
            }
            catch (Exception)
            {
                mBF06CellValue = 0;
            }
        }

        private bool mReferenceByBF06 = true;
        /// <summary>
        /// Gets or sets a value referencing the by bf 6.
        /// </summary>
        /// <value><c>true</c> if reference by bf 6; otherwise, <c>false</c>.</value>
        public bool ReferenceByBF06
        {
            get { return mReferenceByBF06; }
            set { mReferenceByBF06 = value; }
        }

        /// <summary>
        /// Convers the address to direct one. When referencing by BF06 is on,
        /// the value read from the BF06 cell is added to the relative address.
        /// </summary>
        /// <param name="relativeAddress">The relative address.</param>
        /// <returns>The computed position.</returns>
        private ushort ConverAddressToDirectOne(ushort relativeAddress)
        {
            if (ReferenceByBF06)
            {
                // Example: base 0x0100 plus relative 0x18 gives 0x0118. A sum above 65535 makes
                // Convert.ToUInt16 throw OverflowException.
                return Convert.ToUInt16(mBF06CellValue + relativeAddress);
            }
            return relativeAddress;
        }

        public override int DomainValue
        {
            get
            {
                return DOMAIN_CCT_VALUE;
            }
        }
        
        /// <summary>
        /// Changes the cell value. Writed the domain value into the device.
        /// </summary>
        /// <returns>The operation result.</returns>
        public eResponseCode ChangeDomainRecordValue()
        {
            return ChangeCellValue(DOMAIN_ADDRESS, DomainValue);
        }

        /// <summary>
        /// Only subdomains 0 to 3 are accepted; any other value quietly falls back to 0.
        /// </summary>
        public override int SubDomainValue
        {
            get
            {
                return mSubDomain;
            }
            set
            {
                switch (value)
                {
                    case 0:
                    case 1:
                    case 2:
                    case 3:
                        mSubDomain = value;
                        break;
                    default:
                        mSubDomain = SUBDOMAIN_DEFAULT_VALUE;
                        break;
                }
            }
        }

        /// <summary>
        /// Changes the cell value. Writes the subdomain value in the device.
        /// </summary>
        /// <returns>The operation result.</returns>
        public eResponseCode ChangeSubDomainRecordValue()
        {
            return ChangeCellValue(SUBDOMAIN_ADDRESS, SubDomainValue);
        }

        protected override void Try_CyberCell_Courier()
        {
            // The cyber cell counts as present when reading it succeeds, so any read failure reads
            // as "no cyber cell".
            CyberCellExists = ReadCellValue(CYBER_CELL_ADDRESS);
        }

        /// <summary>
        /// Reads the cell value.
        /// </summary>
        /// <param name="cellAddress">The cell address.</param>
        /// <returns>The result of the read operation. True; if the operation passed successfully,
        /// False; otherwise.</returns>
        public bool ReadCellValue(UInt16 cellAddress)
        {
            bool bResult = false;
            try
            {
                ushort newAddress = ConverAddressToDirectOne(cellAddress);
                c32cs_std_read_cell pRequest =
                    new c32cs_std_read_cell(READING_CELL_PROCEDURE_NAME, IEDAddressAsByte, newAddress);

                bResult = CallRequest(pRequest);
            }
            catch (Exception)
            { }

            return bResult;
        }

        /// <summary>
        /// Calls the request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The result of the request operation.</returns>
        private bool CallRequest(c32cs.Ic32cs_Request request)
        {
            try
            {
                request.Response += request_Response;
                object pRequest = request;
                C32CsInstance.Add_request(ref pRequest);

                // Waits with no timeout, so a request that never gets a callback blocks the
                // calling thread.
                Semaphore.WaitOne();
            }
            catch (Exception)
            {
                OperationResult = eResponseCode.EUSERABORT;
            }

            if (OperationResult != eResponseCode.ECOMMSOK)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Handles the Response event of the request control.
        /// This function is as a callback from the lower layer alorithm.
        /// </summary>
        /// <param name="pOwner">The owner object.</param>
        /// <param name="pData">The data object.</param>
        /// <param name="pResult">If set to <c>true</c> the operation will be successfull processed.</param>
        private void request_Response(object pOwner, c32cs_data pData, bool pResult)
        {
            // Set to OK first so that a successful response with a known name reports success.
            OperationResult = eResponseCode.ECOMMSOK;

            try
            {
                if (!pResult)
                {
                    long cResponse = pData.c32cs_response_code;
                    
                    if (cResponse == ERR_NO_PASSWORD)
                    {
                        OperationResult = eResponseCode.EPASSWORD_ERROR;
                    }
                    else
                    {
                        OperationResult = eResponseCode.EUSERABORT;
                    }

                    return;
                }

                OperationResult = ProcessResponseResults(pOwner);
            }
            catch (Exception)
            {
                OperationResult = eResponseCode.EUSERABORT;
            }
            finally
            {
                // Always released, even on exceptions, so the waiting CallRequest can return.
                this.Semaphore.Release();
            }
        }

        /// <summary>
        /// Processes the response results.
        /// </summary>
        /// <param name="pOwner">The owner object that provides another params and values.</param>
        /// <returns>The operation result.</returns>
        private eResponseCode ProcessResponseResults(object pOwner)
        {
            c32cs.Ic32cs_Request request = pOwner as c32cs.Ic32cs_Request;
            if (request == null)
            {
                return eResponseCode.EUSERABORT;
            }
            const eResponseCode eResult = eResponseCode.ECOMMSOK;

            // The request name chooses how the response is handled; unknown names count as
            // failure.
            switch (request.Name.ToString())
            {
                case DOMAIN_SUPPORT_PROCEDURE_NAME:
                    break;

                case CHANGING_CELL_PROCEDURE_NAME:
                    break;

                case READING_CELL_PROCEDURE_NAME:
                    DecodeReceivedValue(request);
                    break;

                default:
                    return eResponseCode.EUSERABORT;
            }
            return eResult;
        }

        /// <summary>
        /// Decodes the received value from the interface.
        /// </summary>
        /// <param name="response">The response object.</param>
        private void DecodeReceivedValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell readCellRequest = response as c32cs_std_read_cell;
            if (readCellRequest != null)
            {
                var cValue = new cdStdValue();
                
                byte[] rawData = readCellRequest.Courier_data;
                ReadValue = cValue.Decode_value(ref rawData).ToString();
            }
        }

        /// <summary>
        /// Checks the domain support by the device.
        /// The output data shall be tested by the OperationResult property.
        /// </summary>
        public eResponseCode CheckDomainSupport()
        {
            try
            {
                c32cs.Ic32cs_Request pRequest = new c32cs_Block_transfer_domain_supported(
                    DOMAIN_SUPPORT_PROCEDURE_NAME
                        , this.IEDAddressAsByte, Convert.ToUInt16(DomainValue));
                CallRequest(pRequest);
            }
            catch (Exception)
            {
                OperationResult = eResponseCode.EUSERABORT;
            }
            return OperationResult;
        }

        /// <summary>
        /// String write: Courier type 24 with the string length as the length byte; a string longer
        /// than 255 characters overflows Convert.ToByte.
        /// </summary>
        public eResponseCode ChangeCellValue(UInt16 cellAddress, string cellValue)
        {
            return ChangeCellValue_Base(cellAddress
                                   , 24
                                   , Convert.ToByte(cellValue.ToString().Length)
                                   , cellValue);
        }

        /// <summary>
        /// Int16 write: type 36, length 2.
        /// </summary>
        protected eResponseCode ChangeCellValue(UInt16 cellAddress, Int16 cellValue)
        {
            return ChangeCellValue_Base(cellAddress
                                   , 36
                                   , Convert.ToByte(2)
                                   , cellValue);
        }
        /// <summary>
        /// Index write: type 80, with the length byte set to the number of decimal digits, for
        /// example 6 gives 1.
        /// </summary>
        protected eResponseCode ChangeCellValue(UInt16 cellAddress, int valueIndex)
        {
            return ChangeCellValue_Base(cellAddress
                                   , 80
                                   , Convert.ToByte(valueIndex.ToString().Length)
                                   , valueIndex);
        }

        protected eResponseCode ChangeCellValue_Base(ushort cellAddress, byte courierType, byte courierLength
            , object cellValue)
        {
            ceStdValue cOut = null;
            byte[] value;
            ushort dictAddress=0;

            try
            {
                cOut = new ceStdValue();
                value = cOut.Encode_value(courierType, courierLength, cellValue);

                dictAddress = ConverAddressToDirectOne(cellAddress);

                var pRequest = new c32cs_std_change_cell(CHANGING_CELL_PROCEDURE_NAME
                    , this.IEDAddressAsByte, dictAddress, value);

                CallRequest(pRequest);
            }
            catch (Exception)
            {
                OperationResult = eResponseCode.EUSERABORT;
            }
            return OperationResult;
        }

        /// <summary>
        /// Changes the version record value.
        /// </summary>
        /// <param name="value">The version value to be written to the device.</param>
        /// <returns>The operation result.</returns>
        public eResponseCode ChangeVersionRecordValue(Int16 value)
        {
            return ChangeCellValue(VERSION_ADDRESS, value);
        }
    }// UpcCommunication
}

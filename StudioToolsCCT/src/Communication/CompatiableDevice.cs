using System;
using System.Threading;
using CommunicationsLib;
using c32cs_net_wrapper;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// Asks the device through Courier whether it supports the curve domain and blocks until the
    /// callback answers.
    /// </summary>
    internal class CompatiableDevice
    {
        /// <summary>
        /// EventWaitHandle to wait for the relay Courier request/response
        /// completed successfully or not.
        /// </summary>
        private EventWaitHandle mWait = new EventWaitHandle(false, EventResetMode.AutoReset);

        /// <summary>
        /// Milliseconds to wait for the response, longer than the engine takes to give up on a
        /// device that does not answer.
        /// </summary>
        private const int RESPONSE_TIMEOUT = 120000;

        private cCourierInstance mCourierInstance;
        /// <summary>
        /// Gets the courier instance.
        /// </summary>
        /// <value>The courier instance.</value>
        protected cCourierInstance CourierInstance
        {
            get
            {
                return mCourierInstance;
            }
        }

        private int mRelayAddress;
        /// <summary>
        /// Gets the relay address.
        /// </summary>
        /// <value>The relay address.</value>
        protected int RelayAddress
        {
            get
            {
                return mRelayAddress;
            }
        }

        private bool mIsCompatiable;
        /// <summary>
        /// Gets a value indicating whether this instance is compatiable.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is compatible; otherwise, <c>false</c>.
        /// </value>
        public bool IsCompatiable
        {
            get
            {
                return mIsCompatiable;
            }
            protected set
            {
                mIsCompatiable = value;
            }
        }

        protected EventWaitHandle Wait
        {
            get { return mWait; }
        }

        private string mErr = string.Empty;
        public string Err
        {
            get 
            { 
                return mErr; 
            }
            protected set
            {
                mErr = value;
            }
        }

        public CompatiableDevice(cCourierInstance courierInstance, int relayAddress)
        {
            if (courierInstance == null)
            {
                throw new NullReferenceException("CourierInstance parameter not initialized.");
            }
            mCourierInstance = courierInstance;
            mRelayAddress = relayAddress;
        }

        internal void Execute()
        {
            if (CourierInstance != null)
            {
                Check_compatibility_Courier();
            }
            else
            { 
                IsCompatiable = false;
                return;
            }

            // Waits for Courier_OperationCallBack to call Set; if the callback never arrives, the
            // device stays marked incompatible.
            if (!Wait.WaitOne(RESPONSE_TIMEOUT))
            {
                return;
            }
            if (!string.IsNullOrEmpty(Err))
            {
                throw new Exception(Err);
            }
        }

        #region Courier Transfers
        /// <summary>
        /// Check_compatibility_s the courier.
        /// </summary>
        private void Check_compatibility_Courier()
        {
            var cReqBlockDomainSupported =
                new c32cs_Block_transfer_domain_supported("CompatiableDomainTest",
                    Convert.ToByte(RelayAddress)
                   , (uint)UpcCommunication.DOMAIN_CCT_VALUE);
            cReqBlockDomainSupported.Response += Courier_OperationCallBack;

            object pRequest = cReqBlockDomainSupported;
            
            CourierInstance.C32CSInstance.Add_request(ref pRequest);
        }
        private void Courier_OperationCallBack(object owner, c32cs_data data, bool result)
        {
            IsCompatiable = false;
            if (result)
            {
                // The response data is read as a boolean flag; a failed response leaves the device
                // marked incompatible.
                IsCompatiable = Convert.ToBoolean(data.Data);
            }
            Wait.Set();
        }
        #endregion
    }
}

/*
 * Creates and holds the c32cs connection object used to talk to a device. Execute picks a serial
 * or an Ethernet connection from the runtime type of the settings it is given, stores it in
 * C32CSInstance and then applies the transaction timing values to it. C32CSInstance stays null
 * until Execute succeeds. Disposal waits for any running transaction to finish before disposing
 * the connection, and does this only once.
 */
using System;
using System.Text;
using c32cs_net_wrapper;
using UserCurveTool.Languages;

namespace CommunicationsLib
{
    public class cCourierInstance : IDisposable
    {
        private bool disposedValue;

        public c32cs C32CSInstance { get; private set; }
        /// <summary>
        /// Front and rear serial settings both build a serial connection from the port, baud rate,
        /// parity, data bits and stop bits. Ethernet settings build one from the IP address, with
        /// the bay and device addresses converted by Convert.ToByte, which throws if a value does
        /// not fit in 0 to 255.
        /// </summary>
        public void Execute(Studio.Tools.CCT.Communication.ConnectionParameters settings)
        {
            c32cs instance = null;
            if (settings is Studio.Tools.CCT.Communication.FrontSerial_ConnectionParameters || settings is Studio.Tools.CCT.Communication.RearSerial_ConnectionParameters)
            {
                instance = new c32cs("COMInstance",
                    settings.ComPort,
                    settings.BaudRate,
                    settings.ParityAsIOParity,
                    settings.DataBits,
                    settings.StopBitsAsIOStopBits,
                    true);
            }
            else if (settings is Studio.Tools.CCT.Communication.EthernetConnectionParameters)
            {
                instance = new c32cs("EthernetInstance",
                    "RpcDll.dll",
                    settings.IPAddress,
                    Convert.ToByte(settings.BayAddres),
                    Convert.ToByte(settings.DeviceAddress));
            }
            else
            {
                // Any other settings type fails here, before C32CSInstance is assigned.
                throw new Exception(LanguageResources.GetString("NotSupportedConnectionParametersType"));
            }
            C32CSInstance = instance;

            // Timing and retry values are applied after the instance is stored, so both connection
            // kinds get the same transaction settings.
            C32CSInstance.Set_transaction_values(
                settings.BussHoldOff,
                settings.BusyCount,
                settings.ResetResponse,
                settings.ResponseTime,
                settings.TryCount,
                settings.TransmitDelayTime,
                settings.GlobalTransmitTime);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    if (C32CSInstance != null)
                    {
                        // Waits while a transaction is still running. DoEvents keeps the UI thread
                        // pumping messages during the wait, which also lets other queued handlers
                        // run in the middle of disposal.
                        while (C32CSInstance.Is_busy)
                        {
                            System.Windows.Forms.Application.DoEvents();
                        }
                        C32CSInstance.Dispose();
                    }
                }
                // The flag is set even when not disposing, so any later Dispose call does nothing.
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }

}

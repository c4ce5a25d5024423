using System;
using System.IO;
using System.Threading;
using c32cs_net_wrapper;
using CCTCommunicationsLib;
using CommunicationsLib;
using Xunit;

namespace CSharpTests.Communications
{
    [CollectionDefinition("Communications")]
    public class CommunicationsCollection : ICollectionFixture<CSharpTests.Start.ProgramFixture> { }

    /// <summary>
    /// Test scaffolding: a fresh simulated relay (stubs/C32CSLib, relay.txt) and a courier
    /// instance opened on the front serial connection, as the send and extract jobs open it.
    /// </summary>
    internal static class TestRelay
    {
        /// <summary>
        /// Reloads the relay from the stand-in's data file; with a password, from a copy whose
        /// relay password is that one, and with lines (sections of the data file) added at its end.
        /// </summary>
        public static void Load(string password = null, string lines = null)
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "relay.txt");
            if (password != null)
            {
                string copy = Path.Combine(Path.GetTempPath(), "relay-005-tests.txt");
                File.WriteAllText(copy, File.ReadAllText(file).Replace("password = AAAA", "password = " + password) + lines);
                file = copy;
            }
            C32CSLib.C32.RelayFile = file;
        }

        public static cCourierInstance Open()
        {
            var courier = new cCourierInstance();
            courier.Execute(ConnectionManager.GetConnectionParameters(
                Studio.Tools.CCT.Communication.ConnectionParametersAsSettings.ConnectionType.FrontSerial));
            return courier;
        }

        /// <summary>
        /// Queues the request on the instance and waits for its Response.
        /// </summary>
        public static bool Run(cCourierInstance courier, c32cs.Ic32cs_Request request)
        {
            bool success = false;
            using (var answered = new ManualResetEvent(false))
            {
                request.Response += (owner, data, result) => { success = result; answered.Set(); };
                object queued = request;
                courier.C32CSInstance.Add_request(ref queued);
                Assert.True(answered.WaitOne(10000), "no response from " + request.Name);
            }
            return success;
        }
    }
}

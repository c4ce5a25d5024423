/*
 * Checks, for each stored connection kind, that a courier instance opened from the stored settings
 * can reach the simulated relay. The test reloads the relay, restores and stores the connection
 * parameters, and opens the courier on the preferred parameters. It then queues a standard cell
 * read through TestRelay.Run and decodes the answer.
 */
using c32cs_net_wrapper;
using CCTCommunicationsLib;
using CommunicationsLib;
using Studio.Tools.CCT.Communication;
using Xunit;
using ConnectionType = Studio.Tools.CCT.Communication.ConnectionParametersAsSettings.ConnectionType;

namespace CSharpTests.Communications
{
    [Collection("Communications")]
    public class CourierInstanceTests
    {
        /// <summary>
        /// The stored connection of each kind opens a c32cs whose requests reach the relay.
        /// </summary>
        [Theory]
        [InlineData(ConnectionType.FrontSerial)]
        [InlineData(ConnectionType.Ethernet)]
        public void Execute_OnStoredConnection_ReadsTheRelay(ConnectionType type)
        {
            TestRelay.Load();
            ConnectionParametersAsSettings stored = ConnectionManager.GetConnectionParameters(type);
            stored.RestoreSettings();
            // Execute below opens whatever GetPreferedConnectionParams returns, so the theory's
            // connection type reaches the courier only through this store.
            ConnectionManager.StoreConnection(stored);

            using (var courier = new cCourierInstance())
            {
                courier.Execute(ConnectionManager.GetPreferedConnectionParams());
                var read = new c32cs_std_read_cell("Read Model", 1, 0x0006);

                Assert.True(TestRelay.Run(courier, read));
                // Courier_data holds the raw answer bytes. Decode_value takes them by ref, so they
                // go through a local, and the padded text is trimmed before the comparison.
                byte[] value = read.Courier_data;
                Assert.Equal("SIM100A1", new cdStdValue().Decode_value(ref value).ToString().Trim());
            }
        }
    }
}

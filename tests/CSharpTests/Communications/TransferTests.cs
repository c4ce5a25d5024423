using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using CommunicationsLib;
using CSharpTests.Start;
using Xunit;

namespace CSharpTests.Communications
{
    /// <summary>
    /// frmTransfer as CommsOperationAsIEDTool runs it after the password entry, on the started
    /// program's UI thread: eUPLOAD sends a file to a relay slot, eDOWNLOAD extracts the slot into a
    /// file.
    /// </summary>
    [Collection("Communications")]
    public class TransferTests
    {
        private const int DOMAIN = 6;
        private const int SLOT = 2;

        private static eResponseCode Transfer(string file, frmTransfer.eTransferType type, cCourierInstance courier, Form owner)
        {
            using (var transfer = new frmTransfer(file, type, DOMAIN, SLOT, courier, 1))
            {
                transfer.Owner = owner;
                if (transfer.PerformPreProcessing())
                    transfer.ShowDialog();
                return transfer.TransferResult;
            }
        }

        /// <summary>
        /// A file in the extracted form (header as the relay's slot answers it, then the data)
        /// sent to the slot and extracted again comes back byte for byte.
        /// </summary>
        [Fact]
        public void SendThenExtract_GivesTheFileBackByteForByte()
        {
            string sent = Path.GetTempFileName(), extracted = Path.GetTempFileName();
            byte[] header = Encoding.ASCII.GetBytes("APP: Courier\nTYPE: Binary\nFORMAT: 1.0\nMODEL: SIM100A1        \n" +
                "VERSION: 2.0\nDOMAIN: 6\nSUBDOMAIN: 2\nREFERENCE: Curve three     \n\r\n\x1A");
            File.WriteAllBytes(sent, header.Concat(Enumerable.Range(0, 300).Select(i => (byte)i)).ToArray());

            TestRelay.Load();
            var results = ProgramHost.Invoke(() =>
            {
                Form owner = ProgramHost.EnsureStarted();
                using (var courier = TestRelay.Open())
                {
                    var entry = new cHandlePasswordEntry(courier, 1, owner);
                    entry.Execute();
                    return new[] { entry.PasswordEntryResult,
                        Transfer(sent, frmTransfer.eTransferType.eUPLOAD, courier, owner),
                        Transfer(extracted, frmTransfer.eTransferType.eDOWNLOAD, courier, owner) };
                }
            });
            Assert.Equal(new[] { eResponseCode.OK, eResponseCode.ECOMMSOK, eResponseCode.ECOMMSOK }, results);
            Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(extracted));
        }

        /// <summary>
        /// Without the password entered the relay answers 0x611, which the caller must see as a
        /// password error to prompt and try again.
        /// </summary>
        [Fact]
        public void SendWithoutPassword_GivesPasswordError()
        {
            string sent = Path.GetTempFileName();
            File.WriteAllBytes(sent, Encoding.ASCII.GetBytes("VERSION: 2.0\n\x1A\x01\x02"));

            TestRelay.Load();
            Assert.Equal(eResponseCode.EPASSWORD_ERROR, ProgramHost.Invoke(() =>
            {
                using (var courier = TestRelay.Open())
                {
                    return Transfer(sent, frmTransfer.eTransferType.eUPLOAD, courier, ProgramHost.EnsureStarted());
                }
            }));
        }
    }
}

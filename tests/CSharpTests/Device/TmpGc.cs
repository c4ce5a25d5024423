using System;
using Xunit;
namespace CSharpTests.Device
{
    [Collection("Communications")]
    public class TmpGc
    {
        [Fact]
        public void Gc()
        {
            for (int i = 0; i < 3; i++) { GC.Collect(); GC.WaitForPendingFinalizers(); }
        }
    }
}

using System;

namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// CRC-16 (polynomial 0x8005, reflected, initial value 0) over the binary part of a .crv file,
    /// and the byte-order reversal used on big-endian hosts.
    /// </summary>
    public static class CRC16Support
    {
        public static ushort GenerateCRC(byte[] data)
        {
            ushort crc = 0;
            foreach (byte b in data)
            {
                crc ^= b;
                for (int bit = 0; bit < 8; bit++)
                {
                    crc = (crc & 1) != 0 ? (ushort)((crc >> 1) ^ 0xA001) : (ushort)(crc >> 1);
                }
            }
            return crc;
        }

        /// <summary>
        /// Returns a copy of the bytes in reverse order.
        /// </summary>
        public static byte[] ReverseByteTable(byte[] table)
        {
            byte[] reversed = (byte[])table.Clone();
            Array.Reverse(reversed);
            return reversed;
        }
    }
}

using System;
using System.Security.Cryptography;
using System.Text;

namespace CCTCommunicationsLib
{
    /// <summary>
    /// Salted SHA-256 of the cyber security password entry. Both calls return 0 on success and -1
    /// on bad arguments.
    /// </summary>
    public static class HashedPassword
    {
        private static readonly RandomNumberGenerator mRandom = RandomNumberGenerator.Create();

        /// <summary>
        /// Appends to hashOut the SHA-256 of the first len characters of text followed by the salt,
        /// as 64 lower case hex digits. Text and salt are left as they are.
        /// </summary>
        public static int Encrypt(StringBuilder text, uint len, StringBuilder salt, StringBuilder hashOut)
        {
            if (text == null || salt == null || hashOut == null || len > text.Length)
                return -1;

            byte[] input = Encoding.UTF8.GetBytes(text.ToString(0, (int)len) + salt.ToString());
            using (SHA256 sha = SHA256.Create())
            {
                foreach (byte b in sha.ComputeHash(input))
                    hashOut.Append(b.ToString("x2"));
            }
            return 0;
        }

        /// <summary>
        /// Appends len random letters (A-Z, a-z) to buf.
        /// </summary>
        public static int GenerateRandomAlphaString(StringBuilder buf, int len)
        {
            if (buf == null || len < 0)
                return -1;

            const string letters = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz";
            byte[] random = new byte[len];
            mRandom.GetBytes(random);
            foreach (byte b in random)
                buf.Append(letters[b % letters.Length]);
            return 0;
        }
    }
}

// Stand-in for the host's string utilities: upper case of any value, password hashes.
using System;
using System.Security.Cryptography;
using System.Text;
namespace SyreRa.Common.Utilities
{
    public static class String
    {
        /// <summary>Upper case of any value (empty for null/DBNull).</summary>
        public static string ToUpper(object value)
        {
            return value == null || value is System.DBNull ? "" : value.ToString().ToUpper();
        }
        /// <summary>SHA-256 of the password, hex.</summary>
        public static string HashPassword(string pwd) { return Hex(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(pwd))); }
        /// <summary>A random salt and the SHA-256 of salt and password: "salt:hash", hex.</summary>
        public static string HashPasswordSalt(string pwd)
        {
            var salt = new byte[16];
            RandomNumberGenerator.Create().GetBytes(salt);
            return Hex(salt) + ":" + HashPassword(Hex(salt) + pwd);
        }
        private static string Hex(byte[] b) { return BitConverter.ToString(b).Replace("-", "").ToLowerInvariant(); }
    }
}

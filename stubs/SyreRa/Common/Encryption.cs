// Stand-in for the host's encryption of format files (.xse): AES with this stand-in's own key; and of a user's secrets.
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace SyreRa.Common
{
    public static class Encryption
    {
        /// <summary>A user's secret, protected for the current user (Windows data protection), as Base64.</summary>
        public static string EncryptStringBase64(string s) { return System.Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(s ?? ""), null, DataProtectionScope.CurrentUser)); }
        public static string DecryptStringBase64(string s) { return Encoding.UTF8.GetString(ProtectedData.Unprotect(System.Convert.FromBase64String(s), null, DataProtectionScope.CurrentUser)); }

        private static Aes Create()
        {
            var aes = Aes.Create();
            var key = new Rfc2898DeriveBytes("SyreRa stand-in", Encoding.UTF8.GetBytes("stand-in salt"), 1000);
            aes.Key = key.GetBytes(32); aes.IV = key.GetBytes(16);
            return aes;
        }

        public static string DecryptString(Stream stream)
        {
            using (var aes = Create())
            using (var reader = new StreamReader(new CryptoStream(stream, aes.CreateDecryptor(), CryptoStreamMode.Read)))
                return reader.ReadToEnd();
        }

        public static Stream EncryptStream(Stream stream)
        {
            var result = new MemoryStream();
            using (var aes = Create())
            using (var crypto = new CryptoStream(result, aes.CreateEncryptor(), CryptoStreamMode.Write))
            {
                stream.CopyTo(crypto);
                crypto.FlushFinalBlock();
                return new MemoryStream(result.ToArray());
            }
        }
    }
}

// Stand-in for the host's encryption of format files (.xse): AES with this stand-in's own key.
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace SyreRa.Common
{
    public static class Encryption
    {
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

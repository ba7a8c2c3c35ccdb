// Stand-in for the host's reversible encryption of a user's secrets (Windows data protection for the current user), as Base64.
using System;
using System.Security.Cryptography;
using System.Text;
namespace SyreRa.Common
{
    public static class Encryption
    {
        public static string EncryptStringBase64(string s) { return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(s ?? ""), null, DataProtectionScope.CurrentUser)); }
        public static string DecryptStringBase64(string s) { return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(s), null, DataProtectionScope.CurrentUser)); }
    }
}

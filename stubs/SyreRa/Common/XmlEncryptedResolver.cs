// Stand-in for the host's resolver of format files that may be encrypted: .xse files are decrypted,
// others read as they are; null when the file is missing.
using System;
using System.IO;
using System.Text;
using System.Xml;

namespace SyreRa.Common
{
    public class XmlEncryptedResolver : XmlUrlResolver
    {
        private readonly string _baseFolder;
        public XmlEncryptedResolver(string baseFolder) { _baseFolder = baseFolder; }

        public override object GetEntity(Uri absoluteUri, string role, Type ofObjectToReturn)
        {
            string path = absoluteUri.IsAbsoluteUri ? absoluteUri.LocalPath : Path.Combine(_baseFolder, absoluteUri.OriginalString);
            if (!File.Exists(path)) return null;
            if (Path.GetExtension(path).ToLower() != ".xse") return File.OpenRead(path);
            using (var file = File.OpenRead(path))
                return new MemoryStream(Encoding.UTF8.GetBytes(Encryption.DecryptString(file)));
        }
    }
}

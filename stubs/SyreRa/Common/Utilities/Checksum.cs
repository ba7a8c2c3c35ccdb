// Stand-in for the host's checksum of a submitted file (MD5 of the stream, hex).
using System;
using System.IO;
using System.Security.Cryptography;
namespace SyreRa.Common.Utilities
{
    public class Checksum
    {
        private readonly string _value;
        public Checksum(MemoryStream stream) { _value = BitConverter.ToString(MD5.Create().ComputeHash(stream.ToArray())).Replace("-", "").ToLowerInvariant(); }
        public override string ToString() { return _value; }
    }
}

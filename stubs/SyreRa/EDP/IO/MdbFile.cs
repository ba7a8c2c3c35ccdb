// Stand-in for the host's Access database loader: no Access driver is at hand here, so it refuses.
using System;

namespace SyreRa.EDP.IO
{
    public static class MdbFile
    {
        public static bool LoadDatabase(string filename, EddFormatDefinition efd)
        {
            throw new NotSupportedException("Access databases can't be read by this host stand-in: " + filename);
        }
    }
}

// Stand-in for the host's zipped EDD loader: each entry <table>.csv/.txt is loaded into that
// table, each .xml entry as DataSet XML.
using System.IO;
using System.IO.Compression;

namespace SyreRa.EDP.IO
{
    public static class ZipFile
    {
        public static bool LoadFile(string filename, EddFormatDefinition efd)
        {
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            System.IO.Compression.ZipFile.ExtractToDirectory(filename, dir);
            try
            {
                bool any = false;
                foreach (string f in Directory.GetFiles(dir, "*", SearchOption.AllDirectories))
                {
                    string ext = Path.GetExtension(f).ToLowerInvariant();
                    if (ext == ".xml") any |= XmlFile.LoadFile(f, efd);
                    else if (ext == ".csv" || ext == ".txt") any |= TextFile.LoadFile(f, efd.GetTable(Path.GetFileNameWithoutExtension(f)));
                }
                return any;
            }
            finally { Directory.Delete(dir, true); }
        }
    }
}

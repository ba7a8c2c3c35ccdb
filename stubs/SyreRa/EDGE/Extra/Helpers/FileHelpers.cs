// Stand-in for the host's file helpers: a backup copy beside a file.
using System.IO;

namespace SyreRa.EDGE.Extra.Helpers
{
    public static class FileHelpers
    {
        /// <summary>Copies path to path + extension (replacing an older backup); false when there is no file.</summary>
        public static bool CreateBackupFile(string path, string extension)
        {
            if (!File.Exists(path)) return false;
            File.Copy(path, path + extension, true);
            return true;
        }
    }
}

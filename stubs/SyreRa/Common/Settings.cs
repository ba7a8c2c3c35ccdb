// Stand-in for the host's program settings: the local working folder.
using System;
using System.IO;
namespace SyreRa.Common
{
    public static class Settings
    {
        public static string GetLocalWorkingFolder()
        {
            string dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "EDGE");
            Directory.CreateDirectory(dir);
            return dir;
        }
    }
}

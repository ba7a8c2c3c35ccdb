// Stand-in for the host's save dialog helper.
using System.IO;
namespace SyreRa.Common.Helpers
{
    public static class SaveDialogHelper
    {
        /// <summary>The file name with the extension of the chosen filter (1-based index) when it has none of its own.</summary>
        public static string AppendExtension(string filter, int filterIndex, string fileName, string defaultExt)
        {
            if (Path.HasExtension(fileName)) return fileName;
            string[] parts = (filter ?? "").Split('|');
            int i = 2 * (filterIndex - 1) + 1;
            string ext = i > 0 && i < parts.Length ? Path.GetExtension(parts[i].Split(';')[0]) : null;
            if (string.IsNullOrEmpty(ext) || ext.Contains("*")) ext = string.IsNullOrEmpty(defaultExt) ? "" : "." + defaultExt.TrimStart('.');
            return fileName + ext;
        }
    }
}

// Stand-in for the host's save dialog helper.
using System.IO;
namespace SyreRa.Common.Helpers
{
    public static class SaveDialogHelper
    {
        /// <summary>The file name ending in the extension of the chosen filter (1-based index, else the default
        /// extension), which is added when the name does not end in it (names may hold dots, "a.b.c").</summary>
        public static string AppendExtension(string filter, int filterIndex, string fileName, string defaultExt)
        {
            string[] parts = (filter ?? "").Split('|');
            int i = 2 * (filterIndex - 1) + 1;
            string ext = i > 0 && i < parts.Length ? Path.GetExtension(parts[i].Split(';')[0]) : null;
            if (string.IsNullOrEmpty(ext) || ext.Contains("*")) ext = string.IsNullOrEmpty(defaultExt) ? "" : "." + defaultExt.TrimStart('.');
            return fileName.EndsWith(ext, System.StringComparison.OrdinalIgnoreCase) ? fileName : fileName + ext;
        }
    }
}

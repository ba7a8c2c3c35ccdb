// Stand-in for the host's attachment (photo/file) helpers.
using System.Data;
using System.IO;
namespace SyreRa.EDGE.Forms
{
    public static class PhotoManager
    {
        /// <summary>The file rows attached to the row, through the format info's file table.</summary>
        public static DataRow[] GetFileRows(Format format, DataRow row, DataRow infoRow)
        {
            var fif = format.FormatInfo as IFormatInfoFile;
            return fif == null ? new DataRow[0] : fif.GetFileRows(ref row, ref infoRow);
        }
        /// <summary>The name with characters not allowed in file names replaced by "_".</summary>
        public static string CleanFileName(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars()) name = name.Replace(c, '_');
            return name;
        }
    }
}

// Stand-in for the host's format-info part naming the file attachment table.
using System.Data;
namespace SyreRa.EDGE
{
    public interface IFormatInfoFile
    {
        string GetTableFile();
        string GetColumnFileName();
        DataRow[] GetFileRows(ref DataRow eddRow, ref DataRow infoRow);
        DataRow AddFileRow(ref DataRow eddRow, ref DataRow infoRow);
    }
}

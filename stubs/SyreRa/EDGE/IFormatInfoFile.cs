// Stand-in for the host's interface of formats that store attached files in a table.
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

// Stand-in for the host's Excel workbook loader: no Excel reader is at hand here, so it refuses.
using System;

namespace SyreRa.EDP.IO
{
    public static class ExcelFile
    {
        public static bool LoadWorkbook(string filename, EddFormatDefinition efd) { return LoadWorkbook(filename, efd, null); }
        public static bool LoadWorkbook(string filename, EddFormatDefinition efd, string tableName)
        {
            throw new NotSupportedException("Excel workbooks can't be read by this host stand-in: " + filename);
        }
    }
}

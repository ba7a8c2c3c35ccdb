// Stand-in for the host's EDD table: a DataTable with the group its schema gives it.
using System.Data;
namespace SyreRa.EDP
{
    public class EddTable : DataTable
    {
        public EddTable() { }
        public EddTable(string name) : base(name) { }
        public string Group { get; set; }
        public bool IsCommentRow(DataRow row) { var edd = DataSet as EddFormatDefinition; return edd != null && edd.IsCommentRow(row); }
        protected override DataTable CreateInstance() { return new EddTable(); }
    }
}

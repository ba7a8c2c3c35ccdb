// Stand-in for the host's EDD table: a DataTable with its group (msprop:Group in the schema).
namespace SyreRa.EDP
{
    public class EddTable : System.Data.DataTable
    {
        public EddTable(string name) : base(name) { }
        public string Group { get { return ExtendedProperties["Group"] as string ?? string.Empty; } }
    }
}

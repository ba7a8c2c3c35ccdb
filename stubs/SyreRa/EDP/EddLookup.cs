// Stand-in for the host's EDD column lookup: the reference table, its target column and included columns
// (msprop:Lookup, msprop:LookupColumn, msprop:IncludeColumns in the schema).
namespace SyreRa.EDP
{
    public class EddLookup
    {
        public System.Data.DataTable Table { get; set; }
        public string TargetColumn { get; set; }
        public string IncludeColumns { get; set; }
    }
}

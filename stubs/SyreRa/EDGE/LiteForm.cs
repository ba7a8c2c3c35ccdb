// Stand-in for the host's lite export group: a named set of EDD tables.
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public class LiteForm
    {
        public LiteForm(string name, DataTable master) { Name = name; if (master != null) Tables.Add(master); }
        public string Name { get; private set; }
        public List<DataTable> Tables { get; } = new List<DataTable>();
    }
}

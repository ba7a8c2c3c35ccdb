// Stand-in for the host's lite export: collects the groups tabs add to the export.
using System.Collections.Generic;
namespace SyreRa.EDGE
{
    public class LiteManager
    {
        public List<LiteForm> Export { get; } = new List<LiteForm>();
        public void AddToExport(List<LiteForm> forms) { Export.AddRange(forms); }
    }
}

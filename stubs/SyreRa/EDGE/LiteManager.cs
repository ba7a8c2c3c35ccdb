// Stand-in for the host's lite export: collects the groups tabs add to the export and writes them, with their rows, to
// the export file (DataSet XML, one table "<group>.<table>" per group table).
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public class LiteManager
    {
        public LiteManager(string file) { File = file; }
        public string File { get; private set; }
        public List<LiteForm> Export { get; } = new List<LiteForm>();
        public void AddToExport(List<LiteForm> forms)
        {
            Export.AddRange(forms);
            var export = new DataSet("LiteExport");
            foreach (LiteForm form in Export)
                foreach (DataTable table in form.Tables)
                {
                    DataTable rows = table.Copy();
                    rows.TableName = form.Name + "." + table.TableName;
                    export.Merge(rows);
                }
            export.WriteXml(File);
        }
    }
}

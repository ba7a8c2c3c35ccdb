// Stand-in for the host main window's device import: File Import picks a file and the device (a
// probe model) or table it holds, and hands both to the format's custom handler (Open).
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE.Extra.Forms;
using SyreRa.EDGE.Probes;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        private void AddImportCommand()
        {
            FileMenu.DropDownItems.Add("&Import...", null, (s, e) =>
            {
                using (var file = new OpenFileDialog { Filter = "Device files|*.csv;*.cdf;*.txt;*.dat;*.xls;*.xlsx|All files|*.*" })
                {
                    if (file.ShowDialog() != DialogResult.OK) return;
                    var names = ProbeManager.GetProbeGroups().SelectMany(g => g.GetModels(g.groupPath)).Select(m => m.modelName)
                        .Concat(Edd.Tables.Cast<EddTable>().Select(t => t.TableName)).Distinct();
                    using (var device = new ChooseDialog("Import " + Path.GetFileName(file.FileName) + " as", names))
                        if (device.ShowDialog() == DialogResult.OK && device.Choice != null && !Import(file.FileName, device.Choice))
                            MessageBox.Show("The file was not imported: " + file.FileName);
                }
            });
        }

        /// <summary>Imports a device file into the open EDD through the format's handler.</summary>
        public bool Import(string filename, string tablename)
        {
            EddFormatDefinition efd = Edd;
            return efd.CustomHandler.Open(filename, ref efd, tablename);
        }
    }
}

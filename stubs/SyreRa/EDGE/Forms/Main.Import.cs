// Stand-in for the host main window's device import: File Import picks a file and asks for the device
// (a probe model) or table it holds, and hands both to the format's custom handler (Open).
using System.IO;
using System.Windows.Forms;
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
                    string device = Microsoft.VisualBasic.Interaction.InputBox("Device (probe model) or EDD table", "Import " + Path.GetFileName(file.FileName));
                    if (device.Length > 0 && !Import(file.FileName, device))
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

// Stand-in for the host main window's record commands and sign-and-submit start: Edit Add/Delete
// record and Print run the selected tab's own commands (ICustomForm); File Sign and Submit has the
// format info prepare a copy of the EDD and shows the copy's tables.
using System.Data;
using System.IO;
using System.Windows.Forms;
using SyreRa.EDGE.BaseForms.Interfaces;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        public readonly ToolStripMenuItem EditMenu = new ToolStripMenuItem("&Edit");

        private void AddRecordCommands()
        {
            EditMenu.DropDownItems.Add("&Add record", null, (s, e) => { var f = GetSelectedITabForm() as ICustomForm; if (f != null) f.AddRecord(); });
            EditMenu.DropDownItems.Add("&Delete record", null, (s, e) => { var f = GetSelectedITabForm() as ICustomForm; if (f != null) f.DelRecord(); });
            EditMenu.DropDownItems.Add("&Print", null, (s, e) => { var f = GetSelectedITabForm(); if (f != null) f.Print(); });
            FileMenu.DropDownItems.Add("Sign and S&ubmit...", null, (s, e) => SignAndSubmit());
        }

        /// <summary>A copy of the EDD prepared by the format info for sign and submit (null when cancelled).</summary>
        public EddFormatDefinition SignAndSubmit()
        {
            var copy = new EddFormatDefinition(Edd.Filename);
            using (var data = new MemoryStream())
            {
                Edd.WriteXml(data);
                data.Position = 0;
                copy.ReadXml(data, XmlReadMode.IgnoreSchema);
            }
            bool loadEdp = false;
            if (!Format.FormatInfo.PrepareForSignAndSubmit(ref copy, ref loadEdp)) return null;
            var pages = new TabControl { Dock = DockStyle.Fill };
            foreach (DataTable t in copy.Tables)
                pages.TabPages.Add(new TabPage(t.TableName) { Controls = { new DataGridView { Dock = DockStyle.Fill, DataSource = t } } });
            var view = new Form { Text = "Sign and Submit - " + copy.Name, Width = 800, Height = 500 };
            view.Controls.Add(pages);
            view.Show(this);
            return copy;
        }
    }
}

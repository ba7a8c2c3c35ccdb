// Stand-in for the host's geology classification wizard: edits the classification text of a row.
using System;
using System.Data;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class GeoWizard : Form
    {
        private readonly TextBox _text = new TextBox { Dock = DockStyle.Fill, Multiline = true };
        public GeoWizard(DataRow row, Format format, FormatInfoEQEDD fi)
        {
            Text = "Classification";
            if (row.Table.Columns.Contains("Classifications")) _text.Text = Convert.ToString(row["Classifications"]);
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(_text); Controls.Add(ok); AcceptButton = ok;
        }
        public string GetDescription { get { return _text.Text; } }
    }
}

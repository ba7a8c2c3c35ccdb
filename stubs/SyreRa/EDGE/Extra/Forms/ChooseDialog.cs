// Stand-in for the host's plain choice dialog: lists items and returns the one picked.
using System.Collections.Generic;
using System.Windows.Forms;

namespace SyreRa.EDGE.Extra.Forms
{
    public class ChooseDialog : Form
    {
        private readonly ListBox _list = new ListBox { Dock = DockStyle.Fill };

        public ChooseDialog(string title, IEnumerable<string> items)
        {
            Text = title;
            foreach (var item in items) _list.Items.Add(item);
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(_list);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        public string Choice { get { return _list.SelectedItem as string; } }
    }
}

// Stand-in for the host's new chain-of-custody dialog: the COC id and, when asked for, the lab.
using System.Windows.Forms;
namespace SyreRa.EDGE.Extra.COC
{
    public class FormCocNewId : Form
    {
        private readonly TextBox _coc = new TextBox { Dock = DockStyle.Top };
        private readonly TextBox _lab = new TextBox { Dock = DockStyle.Top, Visible = false };
        private readonly Label _labLabel = new Label { Text = "Lab:", Dock = DockStyle.Top, Visible = false };

        public FormCocNewId()
        {
            Width = 320; Height = 160; FormBorderStyle = FormBorderStyle.FixedDialog;
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(_lab); Controls.Add(_labLabel); Controls.Add(_coc); Controls.Add(new Label { Text = "COC:", Dock = DockStyle.Top });
            Controls.Add(ok);
            AcceptButton = ok;
        }

        public void ShowLabSelector() { _lab.Visible = _labLabel.Visible = true; }
        public string CocID { get { return _coc.Text; } }
        public string LabID { get { return _lab.Text; } }
    }
}

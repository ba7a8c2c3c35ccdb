// Stand-in for the host's new chain-of-custody dialog: the COC id and, when asked for, the lab. It proposes the id
// from the format's IFormatInfoCOCGeneration for the selected location, the lab and the current user, again as the
// lab is typed, until the user types an id of their own.
using System;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE.Extra.COC
{
    public class FormCocNewId : Form
    {
        private readonly TextBox _coc = new TextBox { Dock = DockStyle.Top };
        private readonly TextBox _lab = new TextBox { Dock = DockStyle.Top, Visible = false };
        private readonly Label _labLabel = new Label { Text = "Lab:", Dock = DockStyle.Top, Visible = false };
        private string _proposed = "";

        public FormCocNewId()
        {
            Width = 320; Height = 160; FormBorderStyle = FormBorderStyle.FixedDialog;
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            Controls.Add(_lab); Controls.Add(_labLabel); Controls.Add(_coc); Controls.Add(new Label { Text = "COC:", Dock = DockStyle.Top });
            Controls.Add(ok);
            AcceptButton = ok;
            _lab.TextChanged += (s, e) => Propose();
            Propose();
        }

        private void Propose()
        {
            var main = Forms.Main.GetInstance();
            var generation = main == null || main.Format == null ? null : main.Format.FormatInfo as IFormatInfoCOCGeneration;
            if (generation == null || _coc.Text != _proposed) return;
            var location = main.GetLocationChooser().GetSelectedLocations().FirstOrDefault();
            string code = location == null ? "" : Convert.ToString(location[main.Format.FormatInfo.GetLocationColKey()]);
            _coc.Text = _proposed = generation.GenerateCOCId(code, _lab.Text, Common.CurrentUser.GetCurrentUser().Name);
        }

        public void ShowLabSelector() { _lab.Visible = _labLabel.Visible = true; }
        public string CocID { get { return _coc.Text; } }
        public string LabID { get { return _lab.Text; } }
    }
}

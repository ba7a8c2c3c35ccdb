// Stand-in for the host's small task chooser: a combo of the EDD's task codes.
using System;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class ucTaskChooserMini : ComboBox, IApplicationComponentTaskChooser
    {
        public ucTaskChooserMini() { DropDownStyle = ComboBoxStyle.DropDownList; }
        public event EventHandler AfterTaskSelected;
        public string GetTaskCode() { return SelectedItem as string; }
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); AfterTaskSelected?.Invoke(this, e); }
    }
}

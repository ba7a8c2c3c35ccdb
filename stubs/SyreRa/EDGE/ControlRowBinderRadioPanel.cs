// Stand-in for the host's radio panel binder: the chosen button's Tag value.
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class ControlRowBinderRadioPanel : ControlRowBinder
    {
        public ControlRowBinderRadioPanel(ref Control panel, ref EddFormatDefinition edd, string table, string column)
            : base(ref panel, ref edd, table, column) { }

        protected override void Hook(Control control)
        {
            foreach (var button in control.Controls.OfType<RadioButton>()) button.CheckedChanged += Edited;
        }

        protected override void ShowValue(object value)
        {
            foreach (var button in Control.Controls.OfType<RadioButton>()) button.Checked = value != null && value.ToString() == button.Tag as string;
        }

        protected override string ReadValue()
        {
            var button = Control.Controls.OfType<RadioButton>().FirstOrDefault(b => b.Checked);
            return button == null ? null : button.Tag as string;
        }
    }
}

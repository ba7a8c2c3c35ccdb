// Stand-in for the host's check-box panel binder: the ticked boxes' Tag values, comma separated.
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class ControlRowBinderCheckBoxPanel : ControlRowBinder
    {
        public ControlRowBinderCheckBoxPanel(ref Control panel, ref EddFormatDefinition edd, string table, string column)
            : base(ref panel, ref edd, table, column) { }

        protected override void Hook(Control control)
        {
            foreach (var box in control.Controls.OfType<CheckBox>()) box.CheckedChanged += Edited;
        }

        protected override void ShowValue(object value)
        {
            var values = (value == null ? "" : value.ToString()).Split(',');
            foreach (var box in Control.Controls.OfType<CheckBox>()) box.Checked = values.Contains(box.Tag as string);
        }

        protected override string ReadValue()
        {
            return string.Join(",", Control.Controls.OfType<CheckBox>().Where(b => b.Checked).Select(b => b.Tag as string));
        }
    }
}

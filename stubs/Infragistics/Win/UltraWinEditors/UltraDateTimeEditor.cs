// Stand-in for the Infragistics date/time editor: a WinForms DateTimePicker; the mask picks date, time or both.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinEditors
{
    public class UltraDateTimeEditor : DateTimePicker
    {
        private string _maskInput;
        public string MaskInput
        {
            get { return _maskInput; }
            set
            {
                _maskInput = value;
                // Only these two tokens count here; Infragistics applies the whole mask as
                // written.
                bool date = value != null && value.Contains("{date}"), time = value != null && value.Contains("hh:mm");
                Format = DateTimePickerFormat.Custom;
                CustomFormat = date && time ? "yyyy-MM-dd HH:mm" : time ? "HH:mm" : "yyyy-MM-dd";
                ShowUpDown = time && !date;
            }
        }
        public ButtonDisplayStyle DropDownButtonDisplayStyle { get; set; }
        public System.DateTime DateTime { get { return Value; } set { Value = value; } }
    }
}

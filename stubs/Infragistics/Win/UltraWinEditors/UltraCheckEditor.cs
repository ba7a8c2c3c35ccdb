// Stand-in for the Infragistics check editor: a WinForms CheckBox.
namespace Infragistics.Win.UltraWinEditors
{
    public class UltraCheckEditor : System.Windows.Forms.CheckBox { }
}

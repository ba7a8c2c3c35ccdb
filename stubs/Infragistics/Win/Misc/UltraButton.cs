// Stand-in for the Infragistics button: a WinForms Button.
namespace Infragistics.Win.Misc
{
    public class UltraButton : System.Windows.Forms.Button { }
}

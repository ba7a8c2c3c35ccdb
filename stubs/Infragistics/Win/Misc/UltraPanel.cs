// Stand-in for the Infragistics panel: a WinForms Panel.
namespace Infragistics.Win.Misc
{
    public class UltraPanel : System.Windows.Forms.Panel { }
}

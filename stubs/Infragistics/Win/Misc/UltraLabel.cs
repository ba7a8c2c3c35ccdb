// Stand-in for the Infragistics label: a WinForms Label.
namespace Infragistics.Win.Misc
{
    public class UltraLabel : System.Windows.Forms.Label { }
}

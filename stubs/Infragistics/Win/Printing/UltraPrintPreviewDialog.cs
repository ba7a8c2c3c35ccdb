// Stand-in for the Infragistics print preview dialog: the WinForms one.
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.Printing
{
    public class UltraPrintPreviewDialog : PrintPreviewDialog
    {
        public UltraPrintPreviewDialog() { }
        public UltraPrintPreviewDialog(IContainer container) { if (container != null) container.Add(this); }
    }
}

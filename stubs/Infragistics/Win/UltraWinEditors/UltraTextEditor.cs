// Stand-in for the Infragistics text editor: a WinForms TextBox.
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }
}

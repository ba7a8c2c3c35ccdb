// Stand-in for the Infragistics group box: a WinForms GroupBox.
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        public GroupBoxViewStyle ViewStyle { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

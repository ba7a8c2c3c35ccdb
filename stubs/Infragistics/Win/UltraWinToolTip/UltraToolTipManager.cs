// Stand-in for the Infragistics tooltip manager: a WinForms ToolTip.
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipManager : ToolTip
    {
        public UltraToolTipManager() { }
        public UltraToolTipManager(IContainer container) : base(container) { }
        public Control ContainingControl { get; set; }
    }
}

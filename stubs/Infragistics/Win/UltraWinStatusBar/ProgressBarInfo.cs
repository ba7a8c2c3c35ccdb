// Stand-in for the Infragistics progress settings of a status panel.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinStatusBar
{
    public class ProgressBarInfo
    {
        private int _value;
        internal ToolStripProgressBar Bar;
        public int Value { get { return _value; } set { _value = value; if (Bar != null) Bar.Value = value; } }
    }
}

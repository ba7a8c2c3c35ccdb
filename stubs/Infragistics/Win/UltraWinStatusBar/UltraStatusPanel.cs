// Stand-in for the Infragistics status panel: text or progress of a status bar, shown as a status label or
// a progress bar.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinStatusBar
{
    public class UltraStatusPanel
    {
        private ToolStripItem _item;
        private string _text;
        private bool _visible = true;
        public string Key { get; set; }
        public string Text { get { return _text; } set { _text = value; if (_item is ToolStripStatusLabel) _item.Text = value; } }
        public PanelStyle Style { get; set; }
        public bool Visible { get { return _visible; } set { _visible = value; if (_item != null) _item.Visible = value; } }
        public int Width { get; set; }
        public ProgressBarInfo ProgressBarInfo { get; } = new ProgressBarInfo();

        internal ToolStripItem Show()
        {
            _item = Style == PanelStyle.ProgressBar ? (ToolStripItem)(ProgressBarInfo.Bar = new ToolStripProgressBar()) : new ToolStripStatusLabel(_text) { Spring = true, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };
            _item.Visible = _visible;
            return _item;
        }
    }
}

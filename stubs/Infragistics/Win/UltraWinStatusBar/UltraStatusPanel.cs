// Stand-in for the Infragistics status panel: text or progress of a status bar.
namespace Infragistics.Win.UltraWinStatusBar
{
    public class UltraStatusPanel
    {
        public string Key { get; set; }
        public string Text { get; set; }
        public PanelStyle Style { get; set; }
        public bool Visible { get; set; } = true;
        public int Width { get; set; }
        public ProgressBarInfo ProgressBarInfo { get; } = new ProgressBarInfo();
    }
}

// Stand-in for the Infragistics progress settings of a status panel.
namespace Infragistics.Win.UltraWinStatusBar
{
    public class ProgressBarInfo
    {
        public int Value { get; set; }
    }
}

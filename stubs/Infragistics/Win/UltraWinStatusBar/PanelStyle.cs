// Stand-in for the Infragistics status bar enumeration PanelStyle.
namespace Infragistics.Win.UltraWinStatusBar
{
    public enum PanelStyle { Text, AutoStatusText, ProgressBar, Date, Time, ControlContainer }
}

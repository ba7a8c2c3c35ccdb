// Stand-in for the Infragistics tab control enumeration ViewStyle.
namespace Infragistics.Win.UltraWinTabControl
{
    public enum ViewStyle { Default, Standard, Office2003, VisualStudio2005, Office2007 }
}

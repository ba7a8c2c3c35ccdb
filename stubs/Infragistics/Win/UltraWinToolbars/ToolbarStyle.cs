// Stand-in for the Infragistics toolbar enumeration ToolbarStyle.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum ToolbarStyle { Default, Office2000, OfficeXP, Office2003, VisualStudio2005, Office2007 }
}

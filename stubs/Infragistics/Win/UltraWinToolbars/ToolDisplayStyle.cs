// Stand-in for the Infragistics toolbar enumeration ToolDisplayStyle.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum ToolDisplayStyle { DefaultForToolType, ImageOnlyOnToolbars, TextOnlyAlways, TextOnlyInMenus, ImageAndText }
}

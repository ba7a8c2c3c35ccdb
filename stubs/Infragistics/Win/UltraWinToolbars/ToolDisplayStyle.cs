// Stand-in for the Infragistics tool display style.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum ToolDisplayStyle { Default, TextOnlyAlways, ImageAndText, DefaultForToolType, ImageOnlyOnToolbars, TextOnlyInMenus }
}

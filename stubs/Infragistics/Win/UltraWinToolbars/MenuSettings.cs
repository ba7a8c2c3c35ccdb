// Stand-in for the Infragistics menu settings.
namespace Infragistics.Win.UltraWinToolbars
{
    public class MenuSettings
    {
        public LabelMenuDisplayStyle LabelDisplayStyle { get; set; }
        public ToolDisplayStyle ToolDisplayStyle { get; set; }
        public DefaultableBoolean UseLargeImages { get; set; }
    }
}

// Stand-in for the Infragistics toolbar settings.
namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolbarSettings
    {
        public DefaultableBoolean AllowCustomize { get; set; }
        public DefaultableBoolean ForceSerialization { get; set; }
    }
}

// Stand-in for the Infragistics small-image appearance of a tool.
namespace Infragistics.Win.UltraWinToolbars
{
    public class AppearancesSmall
    {
        public Appearance Appearance { get; set; } = new Appearance();
    }
}

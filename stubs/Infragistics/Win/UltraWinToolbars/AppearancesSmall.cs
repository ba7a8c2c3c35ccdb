// Stand-in for the Infragistics small-icon appearances of a tool.
using Infragistics.Win;
namespace Infragistics.Win.UltraWinToolbars
{
    public class AppearancesSmall
    {
        public Appearance Appearance { get; set; } = new Appearance();
    }
}

// Stand-in for the Infragistics ribbon tabs.
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinToolbars
{
    public class RibbonTabCollection : List<RibbonTab>
    {
    }
}

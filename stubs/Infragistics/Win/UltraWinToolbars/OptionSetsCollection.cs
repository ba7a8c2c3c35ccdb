// Stand-in for the Infragistics option sets of a toolbars manager.
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinToolbars
{
    public class OptionSetsCollection : List<OptionSet>
    {
    }
}

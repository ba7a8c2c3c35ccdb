// Stand-in for the Infragistics toolbar list drop-down event data.
using System.ComponentModel;
namespace Infragistics.Win.UltraWinToolbars
{
    public class BeforeToolbarListDropdownEventArgs : CancelEventArgs
    {
    }
}

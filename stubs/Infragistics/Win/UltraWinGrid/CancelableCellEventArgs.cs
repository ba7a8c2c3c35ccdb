// Stand-in for the Infragistics grid event data of a cancelable cell event.
using System.ComponentModel;
namespace Infragistics.Win.UltraWinGrid
{
    public class CancelableCellEventArgs : CancelEventArgs
    {
        public CancelableCellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; private set; }
    }
}

// Stand-in for the Infragistics grid's after-select-change event arguments.
using System;
namespace Infragistics.Win.UltraWinGrid
{
    public class AfterSelectChangeEventArgs : EventArgs
    {
    }
}

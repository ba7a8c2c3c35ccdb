// Stand-in for the Infragistics grid event data AfterSelectChangeEventArgs.
using System;
namespace Infragistics.Win.UltraWinGrid
{
    public class AfterSelectChangeEventArgs : EventArgs
    {

    }
}

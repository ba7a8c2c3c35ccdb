// Stand-in for the Infragistics grid enumeration ScrollStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ScrollStyle { Deferred, Immediate }
}

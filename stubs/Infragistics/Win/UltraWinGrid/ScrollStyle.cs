// Stand-in for the Infragistics grid enum ScrollStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ScrollStyle { Default, Immediate, Deferred }
}

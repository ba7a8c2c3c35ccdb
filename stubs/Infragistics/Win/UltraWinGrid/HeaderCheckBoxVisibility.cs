// Stand-in for the Infragistics grid enumeration HeaderCheckBoxVisibility.
namespace Infragistics.Win.UltraWinGrid
{
    public enum HeaderCheckBoxVisibility { Default, Never, Always }
}

// Stand-in for the Infragistics grid enumeration HeaderClickAction.
namespace Infragistics.Win.UltraWinGrid
{
    public enum HeaderClickAction { Default, Select, SortSingle, SortMulti, ExternalSortSingle, ExternalSortMulti }
}

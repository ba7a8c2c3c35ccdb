// Stand-in for the Infragistics grid enum HeaderClickAction.
namespace Infragistics.Win.UltraWinGrid
{
    public enum HeaderClickAction { Default, SortMulti, Select, SortSingle, ExternalSortSingle, ExternalSortMulti }
}

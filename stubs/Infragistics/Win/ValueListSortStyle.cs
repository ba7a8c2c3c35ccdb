// Stand-in for the Infragistics value list sort style.
namespace Infragistics.Win
{
    public enum ValueListSortStyle { None, Ascending, Descending }
}

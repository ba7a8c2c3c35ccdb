// Stand-in for the Infragistics list view item: a WinForms ListViewItem holding its value.
namespace Infragistics.Win.UltraWinListView
{
    public class UltraListViewItem : System.Windows.Forms.ListViewItem
    {
        public UltraListViewItem(object value, object[] subItemValues) : base(value == null ? "" : value.ToString()) { Value = value; }
        public object Value { get; private set; }
    }
}

// Stand-in for the Infragistics value list: the items of a drop-down.
namespace Infragistics.Win
{
    public class ValueList
    {
        public ValueList() { }
        public ValueList(int key) { }
        public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
    }
}

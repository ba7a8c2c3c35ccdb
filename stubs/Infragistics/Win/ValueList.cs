// Stand-in for the Infragistics value list: items shown in a drop-down, optionally sorted.
using System.Collections.Generic;
using System.Linq;

namespace Infragistics.Win
{
    public class ValueList
    {
        public ValueList() { }
        public ValueList(string key) { Key = key; }
        public ValueList(int key) { Key = key.ToString(); }
        public string Key { get; private set; }
        public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
        public ValueListSortStyle SortStyle { get; set; }

        /// <summary>The items in display order.</summary>
        public IEnumerable<ValueListItem> Sorted()
        {
            if (SortStyle == ValueListSortStyle.Ascending) return ValueListItems.OrderBy(i => i.DisplayText);
            if (SortStyle == ValueListSortStyle.Descending) return ValueListItems.OrderByDescending(i => i.DisplayText);
            return ValueListItems;
        }
    }
}

// Stand-in for the Infragistics list of value-list items.
using System.Collections.Generic;
namespace Infragistics.Win
{
    public class ValueListItemsCollection : List<ValueListItem>
    {
        public ValueListItem Add(object dataValue) { var i = dataValue as ValueListItem ?? new ValueListItem(dataValue); base.Add(i); return i; }
        public ValueListItem Add(object dataValue, string displayText) { var i = new ValueListItem(dataValue, displayText); base.Add(i); return i; }
    }
}

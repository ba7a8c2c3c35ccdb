// Stand-in for the Infragistics items of a value list.
using System.Collections.Generic;
namespace Infragistics.Win
{
    public class ValueListItemsCollection : List<ValueListItem>
    {
        public ValueListItem Add(object dataValue)
        {
            var item = new ValueListItem(dataValue, dataValue == null ? "" : dataValue.ToString());
            base.Add(item);
            return item;
        }
    }
}

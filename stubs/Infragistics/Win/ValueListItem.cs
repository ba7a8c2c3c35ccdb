// Stand-in for the Infragistics value list item: a data value with its display text.
namespace Infragistics.Win
{
    public class ValueListItem
    {
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText ?? (dataValue == null ? "" : dataValue.ToString()); }
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
        public override string ToString() { return DisplayText; }
    }
}

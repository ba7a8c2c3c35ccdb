// Stand-in for an Infragistics value-list item: a value and its display text.
namespace Infragistics.Win
{
    public class ValueListItem
    {
        public ValueListItem(object dataValue, string displayText = null) { DataValue = dataValue; DisplayText = displayText ?? (dataValue == null ? "" : dataValue.ToString()); }
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
        public override string ToString() { return DisplayText; }
    }
}

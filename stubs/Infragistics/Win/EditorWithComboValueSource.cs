// Stand-in for the Infragistics combo editor value source.
namespace Infragistics.Win
{
    public enum EditorWithComboValueSource { Default, SelectedItem, CheckedItems }
}

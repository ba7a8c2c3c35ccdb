// Stand-in for the Infragistics combo box tool: a value list with one selected item.
using Infragistics.Win;
namespace Infragistics.Win.UltraWinToolbars
{
    public class ComboBoxTool : ToolBase
    {
        private int _selectedIndex = -1;
        public ComboBoxTool(string key) : base(key) { }
        public ValueList ValueList { get; set; } = new ValueList();
        public int SelectedIndex
        {
            get { return _selectedIndex; }
            set
            {
                if (_selectedIndex == value) return;
                _selectedIndex = value;
                Changed();
                if (ToolValueChanged != null) ToolValueChanged(this, new ToolEventArgs(this));
            }
        }
        public object SelectedItem { get { return _selectedIndex >= 0 && _selectedIndex < ValueList.ValueListItems.Count ? ValueList.ValueListItems[_selectedIndex] : null; } }
        public event ToolEventHandler ToolValueChanged;
    }
}

// Stand-in for the Infragistics toolbars dock area: a WinForms ToolStrip showing the manager's toolbars and ribbon groups (top area only).
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsDockArea : ToolStrip
    {
        private UltraToolbarsManager _manager;
        private DockedPosition _position;

        public UltraToolbarsDockArea() { GripStyle = ToolStripGripStyle.Hidden; Visible = false; }

        public int InitialResizeAreaExtent { get; set; }

        public DockedPosition DockedPosition
        {
            get { return _position; }
            set { _position = value; Dock = value == DockedPosition.Top ? DockStyle.Top : value == DockedPosition.Bottom ? DockStyle.Bottom : value == DockedPosition.Left ? DockStyle.Left : DockStyle.Right; }
        }

        public UltraToolbarsManager ToolbarsManager
        {
            get { return _manager; }
            set { _manager = value; if (value != null) { value.DockAreas.Add(this); Redraw(); } }
        }

        internal void Redraw()
        {
            Items.Clear();
            if (_manager == null || _position != DockedPosition.Top) return;
            foreach (var toolbar in _manager.Toolbars)
            {
                if (Items.Count > 0) Items.Add(new ToolStripSeparator());
                foreach (var tool in toolbar.NonInheritedTools) Items.Add(MakeItem(tool, false));
            }
            foreach (RibbonTab tab in _manager.Ribbon.Tabs)
                foreach (RibbonGroup group in tab.Groups)
                {
                    if (Items.Count > 0) Items.Add(new ToolStripSeparator());
                    foreach (var tool in group.Tools) Items.Add(MakeItem(tool, false));
                }
            Visible = Items.Count > 0;
        }

        private ToolStripItem MakeItem(ToolBase instance, bool inMenu)
        {
            var tool = _manager.Shared(instance);
            string caption = tool.SharedProps.Caption ?? tool.Key;
            var combo = tool as ComboBoxTool;
            if (combo != null)
            {
                var box = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
                box.Items.AddRange(combo.ValueList.ValueListItems.ToArray());
                if (combo.SelectedIndex < box.Items.Count) box.SelectedIndex = combo.SelectedIndex;
                box.SelectedIndexChanged += (s, e) => combo.SelectedIndex = box.SelectedIndex;
                return box;
            }
            if (tool is LabelTool) return new ToolStripLabel(caption);
            ToolStripDropDownItem item = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem(caption) : new ToolStripDropDownButton(caption);
            var menu = tool as PopupMenuTool;
            if (menu != null)
                foreach (var sub in menu.Tools) item.DropDownItems.Add(MakeItem(sub, true));
            else
            {
                if (!inMenu) item = new ToolStripButtonItem(caption);
                item.Click += (s, e) => _manager.OnToolClick(tool);
            }
            var state = tool as StateButtonTool;
            // Only menu items show the checked state in this stub; a checked state button on a
            // toolbar looks unchecked, unlike Infragistics, which draws it pressed.
            if (state != null && item is ToolStripMenuItem) ((ToolStripMenuItem)item).Checked = state.Checked;
            // Only a bold font is taken from the tool's appearance here, and no tool shows an
            // image, unlike Infragistics, which also applies colors and images.
            if (tool.SharedProps.AppearancesSmall.Appearance.FontData.Bold == DefaultableBoolean.True)
                item.Font = new Font(Font, FontStyle.Bold);
            item.Enabled = tool.SharedProps.Enabled;
            item.Visible = tool.SharedProps.Visible;
            return item;
        }

        /// <summary>A plain toolbar button (a drop-down item without a drop-down).</summary>
        private class ToolStripButtonItem : ToolStripDropDownButton
        {
            public ToolStripButtonItem(string text) : base(text) { ShowDropDownArrow = false; }
        }
    }
}

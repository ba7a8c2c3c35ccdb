// Stand-in for the Infragistics toolbars manager: holds the tools, toolbars and ribbon, shows the toolbars and the ribbon's
// groups in its top dock area (a ToolStrip) and raises ToolClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        private bool _initializing, _pending;

        public UltraToolbarsManager() : this(null) { }
        public UltraToolbarsManager(IContainer container)
        {
            if (container != null) container.Add(this);
            Tools = new ToolsCollection(this);
            Toolbars = new UltraToolbarsCollection(this);
        }

        public ToolsCollection Tools { get; private set; }
        public UltraToolbarsCollection Toolbars { get; private set; }
        public int DesignerFlags { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public DefaultableBoolean IsGlassSupported { get; set; }
        public bool LockToolbars { get; set; }
        public bool Office2007UICompatibility { get; set; }
        public OptionSetsCollection OptionSets { get; } = new OptionSetsCollection();
        public Ribbon Ribbon { get; } = new Ribbon();
        public bool ShowQuickCustomizeButton { get; set; }
        /// <summary>
        /// Only stored here; Infragistics draws the toolbars in this style.
        /// </summary>
        public ToolbarStyle Style { get; set; }
        public ToolbarSettings ToolbarSettings { get; } = new ToolbarSettings();
        public MenuSettings MenuSettings { get; } = new MenuSettings();
        /// <summary>
        /// Never raised in this stub, unlike Infragistics, which raises it before showing the
        /// toolbar list.
        /// </summary>
        public event BeforeToolbarListDropdownEventHandler BeforeToolbarListDropdown;
        public ContainerControl DockWithinContainer { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public int ShowFullMenusDelay { get; set; }
        public event ToolClickEventHandler ToolClick;
        internal readonly List<UltraToolbarsDockArea> DockAreas = new List<UltraToolbarsDockArea>();

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; Redraw(); }

        /// <summary>Redraws the toolbars once the current work is done.</summary>
        internal void Refresh()
        {
            if (_initializing || _pending) return;
            _pending = true;
            Application.Idle += OnIdle;
        }

        private void OnIdle(object sender, EventArgs e)
        {
            Application.Idle -= OnIdle;
            _pending = false;
            Redraw();
        }

        internal void Redraw()
        {
            foreach (var area in DockAreas) area.Redraw();
        }

        internal ToolBase Shared(ToolBase tool)
        {
            return Tools.Exists(tool.Key) ? Tools[tool.Key] : tool;
        }

        internal void OnToolClick(ToolBase tool)
        {
            var state = tool as StateButtonTool;
            if (state != null) state.Checked = !state.Checked;
            if (ToolClick != null) ToolClick(this, new ToolClickEventArgs(tool));
        }
    }
}

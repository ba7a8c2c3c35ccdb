// Stand-in for the Infragistics toolbars manager: its ribbon shows as a WinForms ToolStrip in the top dock area.
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        public UltraToolbarsManager() { }
        public UltraToolbarsManager(IContainer container) { if (container != null) container.Add(this); }
        public Appearance Appearance { get; set; } = new Appearance();
        public int DesignerFlags { get; set; }
        public ContainerControl DockWithinContainer { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public DefaultableBoolean IsGlassSupported { get; set; }
        public bool LockToolbars { get; set; }
        public bool Office2007UICompatibility { get; set; }
        public OptionSetsCollection OptionSets { get; } = new OptionSetsCollection();
        public Ribbon Ribbon { get; } = new Ribbon();
        public int ShowFullMenusDelay { get; set; }
        public bool ShowQuickCustomizeButton { get; set; }
        public ToolbarStyle Style { get; set; }
        public ToolbarSettings ToolbarSettings { get; } = new ToolbarSettings();
        public MenuSettings MenuSettings { get; } = new MenuSettings();
        public ToolsCollection Tools { get; } = new ToolsCollection();
        public event ToolClickEventHandler ToolClick;
        public event BeforeToolbarListDropdownEventHandler BeforeToolbarListDropdown;
        public void BeginInit() { }
        public void EndInit() { }
        /// <summary>Raises ToolClick for the tool.</summary>
        public void OnToolClick(ToolBase tool) { ToolClick?.Invoke(this, new ToolClickEventArgs(tool)); }
    }
}

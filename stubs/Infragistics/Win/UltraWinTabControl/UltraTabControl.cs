// Stand-in for the Infragistics tab control: a WinForms TabControl showing the visible tabs' pages.
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTabControl : TabControl, ISupportInitialize
    {
        public UltraTabControl() { Tabs = new UltraTabsCollection(this); }
        public UltraTabsCollection Tabs { get; private set; }
        public DefaultableBoolean AllowTabClosing { get; set; }
        public Appearance HotTrackAppearance { get; set; } = new Appearance();
        public UltraTabSharedControlsPage SharedControlsPage { get; set; }
        public UltraTabControlStyle Style { get; set; }
        public bool UseHotTracking { get; set; }
        public ViewStyle ViewStyle { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        protected override Control.ControlCollection CreateControlsInstance() { return new PageCollection(this); }
        internal void ShowPages()
        {
            var selected = SelectedTab;
            TabPages.Clear();
            foreach (var t in Tabs) if (t.Visible && t.TabPage != null) TabPages.Add(t.TabPage);
            if (selected != null && TabPages.Contains(selected)) SelectedTab = selected;
        }
        private class PageCollection : TabControl.ControlCollection
        {
            public PageCollection(UltraTabControl owner) : base(owner) { }
            /// <summary>
            /// Controls that are not TabPages, the shared-controls page among them, are silently
            /// dropped; in Infragistics that page's controls show on every tab.
            /// </summary>
            public override void Add(Control value) { if (value is TabPage) base.Add(value); }
        }
    }
}

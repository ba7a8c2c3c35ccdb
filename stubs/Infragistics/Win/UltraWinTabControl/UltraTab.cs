// Stand-in for the Infragistics tab: caption, page and visibility of a WinForms tab page.
namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTab
    {
        private UltraTabPageControl _page;
        private string _text;
        private bool _visible = true;
        public UltraTab() { }
        public UltraTab(bool createTabPage) { if (createTabPage) TabPage = new UltraTabPageControl(); }
        internal UltraTabControl Owner { get; set; }
        public UltraTabPageControl TabPage { get { return _page; } set { _page = value; if (_text != null && value != null) value.Text = _text; } }
        public string Text { get { return _text; } set { _text = value; if (_page != null) _page.Text = value; } }
        /// <summary>
        /// Appearance is only stored here; in Infragistics it sets the tab's colours and font.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();
        public int Index { get { return Owner == null ? -1 : Owner.Tabs.IndexOf(this); } }
        public bool Visible { get { return _visible; } set { _visible = value; if (Owner != null) Owner.ShowPages(); } }
        public bool Selected
        {
            get { return Owner != null && _page != null && Owner.SelectedTab == _page; }
            set { if (value && Owner != null && _page != null && _visible) Owner.SelectedTab = _page; }
        }
        public string ForceApplyResources { get; set; }
    }
}

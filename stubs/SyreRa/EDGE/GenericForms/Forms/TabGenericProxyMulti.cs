// Stand-in for the host's generic tab form: one grid over an EDD table through a DataTableProxyMulti.
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Forms;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabGenericProxyMulti : Form, ITabForm
    {
        protected readonly UltraGrid Grid = new UltraGrid { Dock = DockStyle.Fill };
        private readonly DataTableProxyMulti _proxy = new DataTableProxyMulti();
        public TabGenericProxyMulti(string table, DataTableProxyMulti.SpmTables spm, string tabName)
        {
            Name = tabName; Text = tabName;
            _proxy.TableNameMaster = table; _proxy.TableSpm = spm;
            Controls.Add(Grid);
            UltraGrid grid = Grid; Form form = this;
            _proxy.AssignUltraGrid(ref grid, ref form);
        }
        public DataTableProxyMulti GetProxy { get { return _proxy; } }
        public bool CardView { get; set; }
        public bool ShowCommentLines { get; set; }
        public Form Form { get { return this; } }
        public ToolTip GetToolTip() { return new ToolTip(); }
        public void Print() { _proxy.Print(); }
        /// <summary>A tab whose format chose no columns (a generic table tab) shows all the table's columns.</summary>
        public virtual void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { if (!_proxy.IsVisibleResultColumns()) _proxy.ShowColumnMaster_All(); _proxy.Handler_AfterFormatOpened(sender, e); }
        public void Handler_BeforeEddOpen(object sender, EventArgsEdd e) { _proxy.Handler_BeforeEddOpened(sender, e); }
        public virtual void Handler_AfterEddOpen(object sender, EventArgsEdd e) { _proxy.Handler_AfterEddOpened(sender, e); }
        public void Handler_BeforeEddSave(object sender, EventArgsEdd e) { Grid.EndEdit(); }
        public void Handler_AfterEddClosed(object sender, EventArgsEdd e) { _proxy.Handler_BeforeEddOpened(sender, e); }
        public void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e) { _proxy.Handler_AfterTaskFilterChanged(sender, e); }
        public void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e) { _proxy.Handler_AfterLocationFilterChanged(sender, e); }
        public void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser chooser) { _proxy.Handler_AfterLocationSelected(sender, chooser); }
        public void Handler_AfterTabSelected(object sender, ITabForm selectedTab) { _proxy.Handler_AfterTabSelected(sender, selectedTab, selectedTab == this); }
    }
}

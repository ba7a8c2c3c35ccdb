// Stand-in for the Infragistics grid: a WinForms DataGridView.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public partial class UltraGrid : DataGridView
    {
    }
}

namespace Infragistics.Win.UltraWinGrid
{
    // Members the parts call: the layout, rows, binding and selection event.
    public partial class UltraGrid
    {
        private UltraGridLayout _layout;
        public UltraGridLayout DisplayLayout { get { return _layout ?? (_layout = new UltraGridLayout(this)); } }
        public new RowsCollection Rows { get { return new RowsCollection(this); } }
        public void DataBind() { if (BindingContext == null) BindingContext = new BindingContext(); }
        public event AfterSelectChangeEventHandler AfterSelectChange;
        protected override void OnSelectionChanged(System.EventArgs e)
        {
            base.OnSelectionChanged(e);
            if (AfterSelectChange != null) AfterSelectChange(this, new AfterSelectChangeEventArgs());
        }
    }
}

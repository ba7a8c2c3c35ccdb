// Stand-in for the host's field COC control: the COC rows of the selected samples; picking one raises COCChange.
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class ucFieldCoc : UserControl
    {
        public class COCEventArgs : EventArgs { public string COCId { get; set; } }
        public delegate void COCChangeEventHandler(object sender, COCEventArgs e);
        private readonly DataGridView _grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect };
        private DataTable _coc;
        public ucFieldCoc()
        {
            Controls.Add(_grid);
            _grid.SelectionChanged += (s, e) =>
            {
                var v = _grid.CurrentRow == null ? null : _grid.CurrentRow.DataBoundItem as DataRowView;
                if (v != null && v.Row.Table.Columns.Contains("chain_of_custody")) COCChange?.Invoke(this, new COCEventArgs { COCId = Convert.ToString(v["chain_of_custody"]) });
            };
        }
        public event COCChangeEventHandler COCChange;
        public bool COCManagerClosed { get; set; }
        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { }
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e) { _grid.DataSource = null; }
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e) { _coc = e.Edd.Tables[FormatInfoEQEDD.TABLE_COC]; _grid.DataSource = _coc; }
        public void FilterSamples(List<string> ids) { }
    }
}

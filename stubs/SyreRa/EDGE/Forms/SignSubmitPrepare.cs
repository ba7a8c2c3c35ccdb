// Stand-in for the host's sign-and-submit preparation dialog: choose COCs, locations or tasks to submit.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public class SignSubmitPrepare : Form
    {
        private readonly RadioButton _byTask = new RadioButton { Text = "Tasks", Checked = true, AutoSize = true };
        private readonly RadioButton _byCoc = new RadioButton { Text = "COCs", AutoSize = true };
        private readonly RadioButton _byLocation = new RadioButton { Text = "Locations", AutoSize = true };
        private readonly CheckedListBox _list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly CheckBox _loadEdp = new CheckBox { Text = "Load EDP", AutoSize = true };
        private readonly CheckBox _reportable = new CheckBox { Text = "Mark most recent results reportable", AutoSize = true };
        private readonly FormatInfoEQEDD _fi;
        public SignSubmitPrepare(FormatInfoEQEDD fi)
        {
            _fi = fi;
            Text = "Sign and Submit";
            AllTasks = fi.GetTasks(false);
            var top = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            top.Controls.AddRange(new Control[] { _byTask, _byCoc, _byLocation });
            var bottom = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
            bottom.Controls.AddRange(new Control[] { new Button { Text = "Cancel", DialogResult = DialogResult.Cancel }, new Button { Text = "OK", DialogResult = DialogResult.OK }, _reportable, _loadEdp });
            Controls.Add(_list); Controls.Add(top); Controls.Add(bottom);
            foreach (var r in new[] { _byTask, _byCoc, _byLocation }) r.CheckedChanged += (s, e) => Fill();
            Fill();
        }
        private DataView View(string table)
        {
            var t = _fi.Format.Edd.Tables[table];
            return t == null ? new DataView() : new DataView(t);
        }
        private void Fill()
        {
            _list.Items.Clear();
            if (_byTask.Checked) foreach (var t in AllTasks) _list.Items.Add(t);
            else foreach (DataRowView v in View(_byCoc.Checked ? FormatInfoEQEDD.TABLE_COC : FormatInfoEQEDD.TABLE_Location))
                    if (!_fi.Format.Edd.IsCommentRow(v.Row)) _list.Items.Add(new Item { View = v, Text = Convert.ToString(v[_byCoc.Checked ? "chain_of_custody" : "sys_loc_code"]) });
        }
        private class Item { public DataRowView View; public string Text; public override string ToString() { return Text; } }
        public bool LoadEDP { get { return _loadEdp.Checked; } }
        public bool MarkRecentResultsReportable { get { return _reportable.Checked; } }
        public string getChoice { get { return _byCoc.Checked ? "SelectCoc" : _byLocation.Checked ? "SelectLocation" : "SelectTask"; } }
        public List<DataRowView> FilteredCocs { get { return _byCoc.Checked ? _list.CheckedItems.OfType<Item>().Select(i => i.View).ToList() : new List<DataRowView>(); } }
        public List<DataRowView> FilteredLocations { get { return _byLocation.Checked ? _list.CheckedItems.OfType<Item>().Select(i => i.View).ToList() : new List<DataRowView>(); } }
        public List<Task> AllTasks { get; private set; }
        public List<Task> FilteredTasks { get { return _list.CheckedItems.OfType<Task>().ToList(); } }
    }
}

// Stand-in for the host main window's EDD commands: File New/Open/Save of an EDD (DataSet XML). Every
// EDD is a new EddFormatDefinition of the format, with the format's custom handler attached.
using System;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        private void AddEddCommands()
        {
            FileMenu.DropDownItems.Add("&New EDD", null, (s, e) => NewEdd());
            FileMenu.DropDownItems.Add("&Open EDD...", null, (s, e) => Ask(new OpenFileDialog(), OpenEdd));
            FileMenu.DropDownItems.Add("&Save EDD...", null, (s, e) => Ask(new SaveFileDialog(), SaveEdd));
        }

        private static void Ask(FileDialog dialog, Action<string> action)
        {
            dialog.Filter = "EDD (*.xml)|*.xml";
            if (dialog.ShowDialog() == DialogResult.OK) action(dialog.FileName);
        }

        /// <summary>An empty EDD of the format: its definition, the format's custom handler and the
        /// handler's AddDataHandlers.</summary>
        private EddFormatDefinition NewEdd(string schemaFile)
        {
            var efd = new EddFormatDefinition(schemaFile);
            Type type = Format.FindType(typeof(EddCustomHandler));
            if (type == null) return efd;
            efd.CustomHandler = (EddCustomHandler)Activator.CreateInstance(type);
            efd.CustomHandler.Err = new EddError(); // the load's error statuses, set by the handler
            efd.CustomHandler.AddDataHandlers(ref efd);
            return efd;
        }

        /// <summary>Shows the bound rows' errors (the handler's AddError/RemoveError) as the grid's
        /// cell and row errors.</summary>
        private static DataGridView ErrorCells(DataGridView grid)
        {
            grid.CellFormatting += (s, e) =>
            {
                var view = e.RowIndex < 0 || e.ColumnIndex < 0 ? null : grid.Rows[e.RowIndex].DataBoundItem as DataRowView;
                if (view == null) return;
                DataGridViewCell cell = grid.Rows[e.RowIndex].Cells[e.ColumnIndex];
                string text = view.Row.GetColumnError(grid.Columns[e.ColumnIndex].DataPropertyName);
                if (cell.ErrorText != text) cell.ErrorText = text;
                if (grid.Rows[e.RowIndex].ErrorText != view.Row.RowError) grid.Rows[e.RowIndex].ErrorText = view.Row.RowError;
            };
            return grid;
        }

        public void NewEdd()
        {
            ShowEdd(NewEdd(Edd.Filename));
        }

        public void OpenEdd(string file)
        {
            EddFormatDefinition efd = NewEdd(Edd.Filename);
            var tables = efd.Tables.Cast<EddTable>().ToList();
            tables.ForEach(t => { t.Filename = file; t.InitializeLoad(); });
            efd.ReadXml(file, XmlReadMode.IgnoreSchema);
            GiveRowIds(efd);
            tables.ForEach(t => t.FinalizeLoad());
            efd.AcceptChanges(); // a loaded EDD has no pending changes
            ShowEdd(efd);
            EddFile = file;
        }

        /// <summary>Rows loaded without a row id (an EDD made elsewhere, a pre-sampling EDD) get one, as the rows the tabs add.</summary>
        private static void GiveRowIds(EddFormatDefinition efd)
        {
            foreach (var t in efd.Tables.Cast<DataTable>().Where(t => t.Columns.Contains("EDGE_rowID")))
                foreach (DataRow r in t.Rows) if (r.IsNull("EDGE_rowID") && !efd.IsCommentRow(r)) r["EDGE_rowID"] = Guid.NewGuid().ToString();
        }

        /// <summary>The EDD in the window: the tabs are told before and after it opens, the table grids and
        /// the location and task choosers show it.</summary>
        private void ShowEdd(EddFormatDefinition efd)
        {
            var args = new EventArgsEdd(efd, efd.package);
            foreach (var tab in TabForms) Call(tab, "BeforeEddOpen", () => tab.Handler_BeforeEddOpen(this, args));
            Format.Edd = Edd = efd;
            EddFile = null;
            EddModified = false;
            Tabs.Focus(); // a focused grid in a page being removed fails the tab control under Mono
            ShowTables();
            FillChoosers();
            foreach (var tab in TabForms) Call(tab, "AfterEddOpen", () => tab.Handler_AfterEddOpen(this, args));
        }

        /// <summary>Asks for an EDD file and opens it.</summary>
        public void OpenEddDialog() { Ask(new OpenFileDialog(), OpenEdd); }

        /// <summary>Writes the EDD to its file, asking for one the first time.</summary>
        public void SaveExistingEdd() { if (EddFile == null) Ask(new SaveFileDialog(), SaveEdd); else SaveEdd(EddFile); }

        public void SaveEdd(string file)
        {
            Validate();
            var args = new EventArgsEdd(Edd, Format.Rvf);
            foreach (var tab in TabForms) Call(tab, "BeforeEddSave", () => tab.Handler_BeforeEddSave(this, args));
            Edd.WriteXml(file);
            Edd.AcceptChanges(); // nor has a saved one
            EddFile = file;
            EddModified = false;
        }
    }
}

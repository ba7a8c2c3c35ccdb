// Stand-in for the host main window's EDP commands (Tools menu): RunEDP checks and loads the open EDD
// outside EDGE mode (the handler finds Main.RunEDP on the stack) with the package's database
// Connection, and shows the errors; "Pre-sampling EDD" fills a new EDD for a task from the database
// through the handler's PopulatePreSamplingEdd. The package holds the database's tables.
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SyreRa.Common.Data;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        private Connection _connection;
        /// <summary>The host's database connection (user, facility, security mode).</summary>
        public Connection Connection
        {
            get { return _connection ?? (_connection = Connection.SignedIn()); }
            set { _connection = value; }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            ToolsMenu.DropDownItems.Add("&Facility...", null, (s, a) => ChooseFacility(Microsoft.VisualBasic.Interaction.InputBox("Facility code", "Facility")));
            ToolsMenu.DropDownItems.Add("Check and load EDD (&EDP)", null, (s, a) => RunEDP());
            ToolsMenu.DropDownItems.Add("&Convert device EDD", null, (s, a) => ConvertDeviceEdd());
            ToolsMenu.DropDownItems.Add("&Pre-sampling EDD...", null, (s, a) =>
            {
                string task = Microsoft.VisualBasic.Interaction.InputBox("Task code", "Pre-sampling EDD");
                if (task.Length > 0) PreSamplingEdd(task, Microsoft.VisualBasic.Interaction.InputBox("field or lab", "Pre-sampling EDD", "field"));
            });
        }

        /// <summary>Works on the facility of that code (dt_facility).</summary>
        public void ChooseFacility(string code)
        {
            IDbCommand cmd = Connection.CreateCommand();
            cmd.CommandText = "select facility_id, facility_name from dt_facility where facility_code = @code";
            IDbDataParameter p = cmd.CreateParameter();
            p.ParameterName = "code"; p.Value = code;
            cmd.Parameters.Add(p);
            Connection.Open();
            using (IDataReader r = cmd.ExecuteReader())
                if (r.Read()) Connection.SelectedFacility = new Connection.Facility { Id = r.GetInt32(0), Code = code, Name = r[1].ToString() };
            Connection.FacilityId = Connection.SelectedFacility.Id;
            Text = "EDGE - " + Edd.Name + " - " + Connection.SelectedFacility.Name;
        }

        /// <summary>A definition of the format with its handler, the package connected to the database.</summary>
        private EddFormatDefinition ConnectedEdd()
        {
            var efd = new EddFormatDefinition(Edd.Filename);
            efd.package.Connection = Connection;
            var names = new DataSet();
            Connection.Fill(names, "t", "select table_name from information_schema.tables where table_schema = 'public'");
            foreach (DataRow n in names.Tables["t"].Rows)
                Connection.Fill(efd.package, n[0].ToString(), Connection.FillModes.SmartFill);
            efd.CustomHandler = (EddCustomHandler)Activator.CreateInstance(Format.FindType(typeof(EddCustomHandler)));
            efd.CustomHandler.AddDataHandlers(ref efd);
            return efd;
        }

        /// <summary>Loads the open EDD into a new definition whose handler runs outside EDGE mode, and
        /// shows its tables and an "EDP errors" list.</summary>
        public EddFormatDefinition RunEDP()
        {
            Validate();
            EddFormatDefinition efd = ConnectedEdd();
            var xml = new MemoryStream();
            Edd.WriteXml(xml);
            xml.Position = 0;
            var tables = efd.Tables.Cast<EddTable>().ToList();
            tables.ForEach(t => t.InitializeLoad());
            efd.ReadXml(xml, XmlReadMode.IgnoreSchema);
            tables.ForEach(t => t.FinalizeLoad());
            // commit: the map's entries into the database's tables (rows also kept in the package)
            var map = new EddMap(efd);
            map.Run(efd, efd.CustomHandler, efd.package, e => !efd.Tables.Contains(e.Target), Insert);
            var errors = new DataTable("EDP errors");
            foreach (var c in new[] { "table", "row", "column", "error" }) errors.Columns.Add(c);
            foreach (EddTable t in tables)
                foreach (DataRow r in t.Rows.Cast<DataRow>().Where(r => r.HasErrors))
                {
                    if (r.RowError.Length > 0) errors.Rows.Add(t.TableName, t.Rows.IndexOf(r) + 1, "", r.RowError);
                    foreach (DataColumn c in r.GetColumnsInError())
                        errors.Rows.Add(t.TableName, t.Rows.IndexOf(r) + 1, c.ColumnName, r.GetColumnError(c));
                }
            errors.Merge(map.Errors);
            string file = EddFile; bool modified = EddModified;
            ShowEdd(efd); // the tab forms and the location list show the loaded EDD, as after File Open
            EddFile = file; EddModified = modified;
            var page = new TabPage("EDP errors (" + errors.Rows.Count + ")");
            page.Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = errors, ReadOnly = true });
            Tabs.TabPages.Insert(0, page);
            Tabs.SelectedIndex = 1; // a change of index shows the new first page under Mono
            Tabs.SelectedIndex = 0;
            return efd;
        }

        /// <summary>Inserts a mapped row into the database table of its name (values as parameters whose
        /// type the database infers from the column), on the connection's facility where the table has one;
        /// not again when the table already holds its key. The row takes the values the database gives it (its new id).</summary>
        private void Insert(DataRow row)
        {
            if (row.Table.Columns.Contains("facility_id") && row.IsNull("facility_id")) row["facility_id"] = Connection.FacilityId;
            var cols = row.Table.Columns.Cast<DataColumn>().Where(c => !row.IsNull(c)).ToList();
            IDbCommand cmd = Connection.CreateCommand();
            cmd.CommandText = "insert into " + row.Table.TableName + " (" + string.Join(", ", cols.Select(c => c.ColumnName)) +
                ") values (" + string.Join(", ", cols.Select((c, i) => "@p" + i)) + ") on conflict do nothing returning *";
            for (int i = 0; i < cols.Count; i++)
            {
                var p = (Npgsql.NpgsqlParameter)cmd.CreateParameter();
                p.ParameterName = "p" + i;
                p.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown;
                object v = row[cols[i]];
                p.Value = v is DateTime ? ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss") : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
                cmd.Parameters.Add(p);
            }
            Connection.Open();
            using (IDataReader r = cmd.ExecuteReader())
                if (r.Read())
                    for (int i = 0; i < r.FieldCount; i++)
                        if (row.Table.Columns.Contains(r.GetName(i)) && row.IsNull(r.GetName(i))) row[r.GetName(i)] = r.GetValue(i);
        }

        /// <summary>Converts the open (device) EDD: the map's entries whose targets are tables of the
        /// format add their rows to those tables.</summary>
        public EddMap ConvertDeviceEdd()
        {
            Validate();
            var map = new EddMap(Edd);
            map.Run(Edd, Edd.CustomHandler, Edd, e => Edd.Tables.Contains(e.Target), null);
            EddModified = true;
            ShowTables();
            return map;
        }

        /// <summary>A new EDD filled for the task from the database ("field" or "lab"); returns its name.</summary>
        public string PreSamplingEdd(string taskCode, string fieldOrLab)
        {
            EddFormatDefinition efd = ConnectedEdd();
            string name = efd.CustomHandler.PopulatePreSamplingEdd(efd, efd.package, taskCode, fieldOrLab);
            GiveRowIds(efd);
            ShowEdd(efd);
            EddModified = true;
            Text = "EDGE - " + name;
            return name;
        }
    }
}

// Stand-in for the host's database connection (SQL Server), over Npgsql: PostgreSQL stands in for
// the host's database (schema in stubs/db). The connection string comes from the "SyreRa.Connection"
// app setting, else 127.0.0.1 on port EDGE_DB_PORT (environment, default 54329). Fills data sets, runs
// commands, hands out ids from sequences, and holds the user and facility. SQL Server's square-bracket
// identifiers in the SQL it is given are translated to PostgreSQL's quoted ones ([name] -> "name").
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Text.RegularExpressions;
using Npgsql;

namespace SyreRa.Common.Data
{
    public class Connection
    {
        public enum Ids { sample, Sampling, FACILITY_ID, dt_facility, dt_logger_series, FileId, CocID, CocMagId,
            CHAIN_OF_CUSTODY, CHAIN_OF_CUSTODY_MAG, CHAIN_OF_CUSTODY_MAG_MEMBER }
        public enum FillModes { SmartFill }
        public enum SecurityModes { None, DatabaseSecurity, FacilitySecurity }

        public class UserInfo { public int Id; public bool IsAdmin; }
        public class Facility { public int Id; public string Code; public string Name; }

        private readonly NpgsqlConnection _db;

        public int FacilityId { get; set; } = -1;
        public Facility SelectedFacility { get; set; } = new Facility { Id = -1 };
        public UserInfo User { get; set; } = new UserInfo();
        public SecurityModes SecurityMode { get; set; }

        public Connection() : this(ConfigurationManager.AppSettings["SyreRa.Connection"]
            ?? "Host=127.0.0.1;Port=" + (Environment.GetEnvironmentVariable("EDGE_DB_PORT") ?? "54329") + ";Username=postgres;Database=edge") { }
        public Connection(string connectionString) { _db = new NpgsqlConnection(connectionString); }

        /// <summary>The host's sign-in: the database's security mode and the user from the app settings
        /// "SyreRa.SecurityMode" (a SecurityModes name, else FacilitySecurity) and "SyreRa.User" ("id" or "id,admin").</summary>
        public static Connection SignedIn()
        {
            string mode = ConfigurationManager.AppSettings["SyreRa.SecurityMode"], user = ConfigurationManager.AppSettings["SyreRa.User"];
            var c = new Connection { SecurityMode = mode == null ? SecurityModes.FacilitySecurity : (SecurityModes)Enum.Parse(typeof(SecurityModes), mode) };
            if (user != null) c.User = new UserInfo { Id = int.Parse(user.Split(',')[0]), IsAdmin = user.EndsWith(",admin") };
            return c;
        }

        public void Open() { if (_db.State != ConnectionState.Open) _db.Open(); }
        public void Close() { _db.Close(); }
        public IDbCommand CreateCommand() { return new Command(_db.CreateCommand()); }

        private static string Sql(string sql) { return Regex.Replace(sql, @"\[(\w+)\]", "\"$1\""); }

        public object ExecuteScalar(string sql)
        {
            Open();
            using (var cmd = new NpgsqlCommand(Sql(sql), _db)) return cmd.ExecuteScalar();
        }

        public IDataReader OpenReader(string query)
        {
            Open();
            using (var cmd = new NpgsqlCommand(Sql(query), _db)) return cmd.ExecuteReader();
        }

        public void Fill(DataSet ds, string tableName, SafeSqlString sql) { Fill(ds, tableName, sql.Sql); }
        /// <summary>The table's rows afresh from the database table of that name (those of the
        /// connection's facility when one is chosen and the table has facility ids).</summary>
        public void Fill(DataSet ds, string tableName, FillModes mode)
        {
            if (ds.Tables.Contains(tableName)) ds.Tables[tableName].Clear();
            Fill(ds, tableName, "SELECT * FROM \"" + tableName.Replace("\"", "\"\"") + "\"");
            DataTable t = ds.Tables[tableName];
            if (FacilityId == -1 || !t.Columns.Contains("facility_id")) return;
            foreach (DataRow r in t.Select("facility_id <> " + FacilityId + " or facility_id is null")) t.Rows.Remove(r);
        }
        public void Fill(DataSet ds, string tableName, string sql)
        {
            using (var adapter = new NpgsqlDataAdapter(Sql(sql), _db)) adapter.Fill(ds, tableName);
        }

        private int Sequence(string function, string name)
        {
            Open();
            using (var cmd = new NpgsqlCommand("SELECT coalesce(" + function + "(@s::regclass), 0)", _db))
            {
                cmd.Parameters.AddWithValue("s", name + "_seq");
                return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        /// <summary>The sequence of an id (stubs/db): the names the parts use for one id share it.</summary>
        private static string Seq(Ids id)
        {
            switch (id)
            {
                case Ids.sample: case Ids.Sampling: return "sample";
                case Ids.FACILITY_ID: case Ids.dt_facility: return "facility";
                case Ids.dt_logger_series: return "logger_series";
                case Ids.FileId: return "file";
                case Ids.CocID: case Ids.CHAIN_OF_CUSTODY: return "coc";
                case Ids.CocMagId: case Ids.CHAIN_OF_CUSTODY_MAG: return "coc_mag";
                default: return "coc_mag_member";
            }
        }

        public int NewId() { return Sequence("nextval", "id"); }
        public int NewId(Ids id) { return Sequence("nextval", Seq(id)); }
        public int CurrentId(Ids id) { return Sequence("pg_sequence_last_value", Seq(id)); }

        /// <summary>Reserves count ids from the prefix's sequence (the general one for an empty prefix); returns the first.</summary>
        public int ReserveIds(string prefix, int start, int count)
        {
            string seq = string.IsNullOrEmpty(prefix) ? "id" : prefix;
            int first = Sequence("nextval", seq);
            for (int i = 1; i < count; i++) Sequence("nextval", seq);
            return first;
        }

        /// <summary>A command whose SQL text is translated as it is set; a string value of an Int64
        /// parameter is converted when it runs, as SQL Server's client does.</summary>
        private sealed class Command : DbCommand
        {
            private readonly NpgsqlCommand _c;
            public Command(NpgsqlCommand c) { _c = c; }
            public override string CommandText { get { return _c.CommandText; } set { _c.CommandText = Sql(value); } }
            public override int CommandTimeout { get { return _c.CommandTimeout; } set { _c.CommandTimeout = value; } }
            public override CommandType CommandType { get { return _c.CommandType; } set { _c.CommandType = value; } }
            public override bool DesignTimeVisible { get; set; }
            public override UpdateRowSource UpdatedRowSource { get { return _c.UpdatedRowSource; } set { _c.UpdatedRowSource = value; } }
            protected override DbConnection DbConnection { get { return _c.Connection; } set { _c.Connection = (NpgsqlConnection)value; } }
            protected override DbParameterCollection DbParameterCollection { get { return _c.Parameters; } }
            protected override DbTransaction DbTransaction { get { return _c.Transaction; } set { _c.Transaction = (NpgsqlTransaction)value; } }
            public override void Cancel() { _c.Cancel(); }
            private NpgsqlCommand C()
            {
                foreach (NpgsqlParameter p in _c.Parameters)
                    if (p.Value is string && p.DbType == DbType.Int64) p.Value = long.Parse((string)p.Value);
                return _c;
            }
            public override int ExecuteNonQuery() { return C().ExecuteNonQuery(); }
            public override object ExecuteScalar() { return C().ExecuteScalar(); }
            public override void Prepare() { _c.Prepare(); }
            protected override DbParameter CreateDbParameter() { return _c.CreateParameter(); }
            protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return C().ExecuteReader(behavior); }
        }
    }
}

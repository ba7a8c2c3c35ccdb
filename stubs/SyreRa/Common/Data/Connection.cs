// Stand-in for the host's database connection, over Npgsql (PostgreSQL stands in for the host's
// database; connection string from the "SyreRa.Connection" app setting, else 127.0.0.1): fills
// data sets, runs commands, hands out ids from sequences, and holds the user and facility.
using System;
using System.Configuration;
using System.Data;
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
            ?? "Host=127.0.0.1;Username=postgres;Database=edge") { }
        public Connection(string connectionString) { _db = new NpgsqlConnection(connectionString); }

        public void Open() { if (_db.State != ConnectionState.Open) _db.Open(); }
        public void Close() { _db.Close(); }
        public IDbCommand CreateCommand() { return _db.CreateCommand(); }

        public object ExecuteScalar(string sql)
        {
            Open();
            using (var cmd = new NpgsqlCommand(sql, _db)) return cmd.ExecuteScalar();
        }

        public IDataReader OpenReader(string query)
        {
            Open();
            using (var cmd = new NpgsqlCommand(query, _db)) return cmd.ExecuteReader();
        }

        public void Fill(DataSet ds, string tableName, SafeSqlString sql) { Fill(ds, tableName, sql.Sql); }
        public void Fill(DataSet ds, string tableName, FillModes mode) { Fill(ds, tableName, "SELECT * FROM \"" + tableName.Replace("\"", "\"\"") + "\""); }
        public void Fill(DataSet ds, string tableName, string sql)
        {
            using (var adapter = new NpgsqlDataAdapter(sql, _db)) adapter.Fill(ds, tableName);
        }

        private int Sequence(string function, string name)
        {
            Open();
            using (var cmd = new NpgsqlCommand("SELECT " + function + "(@s::regclass)", _db))
            {
                cmd.Parameters.AddWithValue("s", name.ToLowerInvariant() + "_seq");
                return Convert.ToInt32(cmd.ExecuteScalar());
            }
        }

        public int NewId() { return Sequence("nextval", "id"); }
        public int NewId(Ids id) { return Sequence("nextval", id.ToString()); }
        public int CurrentId(Ids id) { return Sequence("currval", id.ToString()); }

        /// <summary>Reserves count ids from the prefix's sequence (the general one for an empty prefix); returns the first.</summary>
        public int ReserveIds(string prefix, int start, int count)
        {
            int first = Sequence("nextval", string.IsNullOrEmpty(prefix) ? "id" : prefix);
            for (int i = 1; i < count; i++) Sequence("nextval", string.IsNullOrEmpty(prefix) ? "id" : prefix);
            return first;
        }
    }
}

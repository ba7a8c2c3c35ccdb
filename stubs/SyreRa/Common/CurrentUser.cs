// Stand-in for the host's current user and the user's settings (a file in the local application data folder).
using System;
using System.Data;
using System.IO;
namespace SyreRa.Common
{
    public class CurrentUser
    {
        private static CurrentUser _instance;
        private readonly DataTable _values = new DataTable("setting") { Columns = { "key", "value" } };
        private readonly string _file = Path.Combine(Settings.GetLocalWorkingFolder(), "user-" + Environment.UserName + ".xml");
        private CurrentUser() { _values.PrimaryKey = new[] { _values.Columns["key"] }; if (File.Exists(_file)) _values.ReadXml(_file); }
        public static CurrentUser GetCurrentUser() { return _instance ?? (_instance = new CurrentUser()); }
        public string Name { get { return Environment.UserName; } }
        public string GetValue(string key, string defaultValue)
        {
            DataRow r = _values.Rows.Find(key);
            return r == null || r.IsNull("value") ? defaultValue : (string)r["value"];
        }
        public void SetValue(string key, string value)
        {
            DataRow r = _values.Rows.Find(key) ?? _values.Rows.Add(key);
            r["value"] = (object)value ?? DBNull.Value;
            _values.WriteXml(_file, XmlWriteMode.WriteSchema);
        }
    }
}

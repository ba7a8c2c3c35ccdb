// Stand-in for the host's per-user options of a form: name/value pairs kept in an XML file in the user's application data.
using System;
using System.Data;
using System.IO;
namespace SyreRa.EDGE
{
    public class UserOptions
    {
        private static readonly string File = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EDGE", "UserOptions.xml");
        private readonly string _prefix;

        public UserOptions(string formTypeName, SyreRa.Common.CurrentUser user) { _prefix = user.Name + "|" + formTypeName + "|"; }

        private static DataTable Load()
        {
            var table = new DataTable("option");
            table.Columns.Add("name");
            table.Columns.Add("value");
            table.PrimaryKey = new[] { table.Columns[0] };
            if (System.IO.File.Exists(File)) table.ReadXml(File);
            return table;
        }

        /// <summary>The stored value, or "" when none is stored.</summary>
        public string GetValue(string name)
        {
            var row = Load().Rows.Find(_prefix + name);
            return row == null ? "" : row["value"] as string ?? "";
        }

        public string get_GetValue(string name) { return GetValue(name); }

        /// <summary>Stores the value; null removes it.</summary>
        public void SetValue(string name, string value)
        {
            var table = Load();
            var row = table.Rows.Find(_prefix + name);
            if (row != null) table.Rows.Remove(row);
            if (value != null) table.Rows.Add(_prefix + name, value);
            Directory.CreateDirectory(Path.GetDirectoryName(File));
            table.WriteXml(File, XmlWriteMode.WriteSchema);
        }
    }
}

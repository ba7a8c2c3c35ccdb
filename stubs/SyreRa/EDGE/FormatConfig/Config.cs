// Stand-in for the host's format configuration: a DataSet saved to <FormatFolder>/<FormatName>_Config.xml
// holding tab settings (ITab), captions (Caption), file options (FormatFile), dynamic enumerations
// (DynamicEnum), settings (Setting) and one table of column settings per configured EDD table.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;

namespace SyreRa.EDGE.FormatConfig
{
    public class Config : DataSet
    {
        private readonly string _file;
        public string Version { get; private set; }

        public Config(string file)
        {
            _file = file;
            DataSetName = "Config";
            Version = "6.6";
            if (File.Exists(file))
            {
                var doc = new XmlDocument();
                doc.Load(file);
                if (doc.DocumentElement.HasAttribute("version")) Version = doc.DocumentElement.GetAttribute("version");
                doc.DocumentElement.RemoveAttribute("version"); // the file's version, not a table: the root stays the data set
                ReadXml(new XmlNodeReader(doc));
            }
            Table("ITab", "name", "caption", "formtitle", "visible", "holetypes");
            Table("Caption", "default", "custom");
            Table("FormatFile", "table", "enabled", "type", "code", "subcode", "monitor", "filter");
            Table("DynamicEnum", "type", "table", "display", "value", "filter");
            Table("Setting", "name", "value");
            AcceptChanges();
        }

        private DataTable Table(string name, params string[] columns)
        {
            DataTable t = Tables.Contains(name) ? Tables[name] : Tables.Add(name);
            foreach (string c in columns) if (!t.Columns.Contains(c)) t.Columns.Add(c);
            return t;
        }

        private DataRow Row(string table, string keyColumn, string key, bool create)
        {
            DataTable t = Tables[table];
            DataRow row = t.Rows.Cast<DataRow>().FirstOrDefault(r => r.RowState != DataRowState.Deleted && key.Equals(r[keyColumn] as string));
            if (row == null && create) { row = t.NewRow(); row[keyColumn] = key; t.Rows.Add(row); }
            return row;
        }

        private string Get(string table, string keyColumn, string key, string column)
        {
            DataRow row = Row(table, keyColumn, key, false);
            return row == null || row.IsNull(column) ? null : (string)row[column];
        }

        public void Save()
        {
            var doc = new XmlDocument();
            using (var w = new StringWriter()) { WriteXml(w); doc.LoadXml(w.ToString()); }
            doc.DocumentElement.SetAttribute("version", Version);
            doc.Save(_file);
        }

        // Tabs
        public string GetTabCaption(string tab) { return Get("ITab", "name", tab, "caption") ?? tab; }
        public string GetFormTitleCaption(string tab) { return Get("ITab", "name", tab, "formtitle") ?? GetTabCaption(tab); }
        public bool GetTabAvaliablility(string tab) { return !"false".Equals(Get("ITab", "name", tab, "visible"), StringComparison.OrdinalIgnoreCase); }
        public string GetTabHoleTypes(string tab) { return Get("ITab", "name", tab, "holetypes"); }
        public void UpdateTabConfig(string name, string caption, string formTitle, bool available, string holeTypes)
        {
            DataRow row = Row("ITab", "name", name, true);
            row["caption"] = caption; row["formtitle"] = formTitle; row["visible"] = available ? "true" : "false"; row["holetypes"] = holeTypes;
        }

        /// <summary>The format's EDD definition, whose columns give captions and default values.</summary>
        public SyreRa.EDP.EddFormatDefinition Edd { get; set; }

        private DataColumn Column(string table, string column)
        {
            return Edd != null && Edd.Tables.Contains(table) && Edd.Tables[table].Columns.Contains(column) ? Edd.Tables[table].Columns[column] : null;
        }

        public string GetColumnCaption(string table, string column)
        {
            var c = Column(table, column);
            return c != null ? c.Caption : column;
        }

        public object GetColumnDefaultValue(string table, string column)
        {
            var c = Column(table, column);
            return c == null || c.DefaultValue == DBNull.Value ? null : c.DefaultValue;
        }

        public void PopulateDefaultValues(ref DataRow row)
        {
            foreach (DataColumn c in row.Table.Columns)
            {
                var value = GetColumnDefaultValue(row.Table.TableName, c.ColumnName);
                if (row.IsNull(c) && value != null) row[c] = value;
            }
        }

        // Captions
        public List<string> GetListOfCaptions() { return Tables["Caption"].Rows.Cast<DataRow>().Select(r => r["default"] as string).ToList(); }
        public object GetCustomCaption(string caption) { return Get("Caption", "default", caption, "custom") ?? caption; }
        public void UpdateCaptionConfig(string defaultCaption, string customCaption) { Row("Caption", "default", defaultCaption, true)["custom"] = customCaption; }

        // Document files per table
        public bool GetFormatFileEnabled(string table) { return "true" == Get("FormatFile", "table", table, "enabled"); }
        public string GetFormatFilePlaceType(string table) { return Get("FormatFile", "table", table, "type"); }
        public string GetFormatFilePlaceCode(string table) { return Get("FormatFile", "table", table, "code"); }
        public string GetFormatFilePlaceSubCode(string table) { return Get("FormatFile", "table", table, "subcode"); }
        public string GetFormatFilePlaceFilter(string table) { return Get("FormatFile", "table", table, "filter"); }
        /// <summary>The document-file options row of a table (null when it has none).</summary>
        public DataRow GetFileAttachementInfo(string table) { return Row("FormatFile", "table", table, false); }
        public bool GetFormatFileMonitor(string table) { return "true" == Get("FormatFile", "table", table, "monitor"); }
        public void UpdateFormatFileConfig(string table, bool enabled, string placeType, string placeCode, string placeSubCode, bool monitor, string filter)
        {
            DataRow row = Row("FormatFile", "table", table, true);
            row["enabled"] = enabled ? "true" : "false"; row["type"] = placeType; row["code"] = placeCode;
            row["subcode"] = placeSubCode; row["monitor"] = monitor ? "true" : "false"; row["filter"] = filter;
        }

        // EDP export
        public bool EdpExport_DisableLocationLoading
        {
            get { return "true" == Get("Setting", "name", "EdpExport_DisableLocationLoading", "value"); }
            set { Row("Setting", "name", "EdpExport_DisableLocationLoading", true)["value"] = value ? "true" : "false"; }
        }

        /// <summary>Adds the column settings table of an EDD table (one row per column) if it is not there.</summary>
        public void AddTable(ref DataTable tab)
        {
            if (Tables.Contains(tab.TableName)) return;
            DataTable t = Table(tab.TableName, "name", "caption", "visible", "order", "default", "lookup", "lookupcolumn", "includecolumn", "filter_column", "filter_value", "required");
            foreach (DataColumn c in tab.Columns) t.Rows.Add(c.ColumnName, c.Caption, true, c.Ordinal);
        }
    }
}

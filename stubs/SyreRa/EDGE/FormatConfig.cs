// Stand-in for the host's format configuration: captions, default values and tab captions, here read from the EDD schema.
using System;
using System.Data;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class FormatConfig
    {
        private readonly EddFormatDefinition _edd;
        public FormatConfig(EddFormatDefinition edd) { _edd = edd; }

        private DataColumn Column(string table, string column)
        {
            return _edd.Tables.Contains(table) && _edd.Tables[table].Columns.Contains(column) ? _edd.Tables[table].Columns[column] : null;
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

        public string GetTabCaption(string tabName) { return tabName; }

        public void PopulateDefaultValues(ref DataRow row)
        {
            foreach (DataColumn c in row.Table.Columns)
            {
                var value = GetColumnDefaultValue(row.Table.TableName, c.ColumnName);
                if (row.IsNull(c) && value != null) row[c] = value;
            }
        }
    }
}

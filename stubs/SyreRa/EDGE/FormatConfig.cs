// Stand-in for the host's format configuration (<Format>_Config.xml): tab captions, attachment settings, EDP export options.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
namespace SyreRa.EDGE
{
    public class FormatConfig
    {
        public DataTable Tabs { get; } = new DataTable("Tab") { Columns = { "name", "caption" } };
        public DataTable FileAttachments { get; } = new DataTable("FileAttachment") { Columns = { "table_name", "enabled", "doc_type", "place_code", "place_subcode" } };
        public bool EdpExport_DisableLocationLoading { get; set; }
        public string GetTabCaption(string name)
        {
            var row = Tabs.Select().FirstOrDefault(r => (r["name"] as string) == name);
            return row == null || row.IsNull("caption") ? name : (string)row["caption"];
        }
        public DataRow GetFileAttachementInfo(string tableName)
        {
            return FileAttachments.Select().FirstOrDefault(r => (r["table_name"] as string) == tableName);
        }
    }
}

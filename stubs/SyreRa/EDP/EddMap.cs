// Stand-in for the host's EDD map runner: reads the format's map (<format>-map.xml beside the schema)
// and, for each entry, makes one target row for each source row whose condition (a handler function
// called by name with (eddRow[, targetRow]) and the texts written after the name, "Name(text, ...)") is True, comment
// rows left out; the row's columns (each under its own condition where written) come from source columns, texts or
// value functions called the same way, remapped
// through the handler's RemapCode where asked. A row that gets no value is not made.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace SyreRa.EDP
{
    public class EddMap
    {
        public class Entry
        {
            public string Source, Target, Condition;
            public List<XElement> Columns;
        }

        public readonly List<Entry> Entries;
        /// <summary>Callbacks that failed: target, source row (1-based), callback, message.</summary>
        public readonly DataTable Errors = new DataTable("Map errors");

        public EddMap(EddFormatDefinition efd)
        {
            string file = Path.Combine(Path.GetDirectoryName(efd.Filename), Path.GetFileNameWithoutExtension(efd.Filename) + "-map.xml");
            Entries = XDocument.Load(file).Root.Elements("entry").Select(e => new Entry
            {
                Source = (string)e.Attribute("source"), Target = (string)e.Attribute("target"),
                Condition = (string)e.Attribute("condition"), Columns = e.Elements("column").ToList()
            }).ToList();
            foreach (var c in new[] { "table", "row", "column", "error" }) Errors.Columns.Add(c);
        }

        /// <summary>Calls "Name" or "Name(text, ...)": the handler's function of that name that takes the
        /// rows (eddRow[, targetRow]), then the texts given.</summary>
        private object Call(EddCustomHandler handler, string call, DataRow eddRow, DataRow targetRow)
        {
            string[] args = call.TrimEnd(')').Split('(', ',').Select(a => a.Trim()).ToArray();
            Func<MethodInfo, int> rows = x => x.GetParameters().Length - args.Length + 1;
            MethodInfo m = handler.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance).First(x => x.Name.Equals(args[0], StringComparison.OrdinalIgnoreCase) &&
                (rows(x) == 1 || rows(x) == 2) && x.GetParameters().Select((p, i) => p.ParameterType == (i < rows(x) ? typeof(DataRow) : typeof(string))).All(t => t));
            return m.Invoke(handler, new object[] { eddRow, targetRow }.Take(rows(m)).Concat(args.Skip(1)).ToArray());
        }

        /// <summary>Runs the entries on the EDD's rows; each target row is added to its table in targets
        /// (made, or given the columns it lacks, as needed) and handed to commit.</summary>
        public void Run(DataSet edd, EddCustomHandler handler, DataSet targets, Func<Entry, bool> which, Action<DataRow> commit)
        {
            foreach (Entry e in Entries.Where(which))
            {
                DataTable source = edd.Tables[e.Source];
                if (source == null) continue;
                DataTable target = targets.Tables[e.Target] ?? targets.Tables.Add(e.Target);
                foreach (XElement c in e.Columns)
                    if (!target.Columns.Contains((string)c.Attribute("name"))) target.Columns.Add((string)c.Attribute("name"));
                foreach (DataRow row in source.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted).ToList())
                {
                    if ((edd as EddFormatDefinition)?.IsCommentRow(row) == true) continue;
                    DataRow t = target.NewRow();
                    string callback = e.Condition;
                    try
                    {
                        if (e.Condition != null && !Convert.ToBoolean(Call(handler, e.Condition, row, t))) continue;
                        foreach (XElement c in e.Columns)
                        {
                            string name = (string)c.Attribute("name");
                            if (c.Attribute("condition") != null && !Convert.ToBoolean(Call(handler, callback = (string)c.Attribute("condition"), row, t))) continue;
                            callback = (string)c.Attribute("value") ?? (string)c.Attribute("source") ?? name;
                            object v = c.Attribute("value") != null ? Call(handler, callback, row, t) : c.Attribute("text") != null ? (string)c.Attribute("text") : row[callback];
                            if (c.Attribute("remap") != null) v = handler.Remap(v, callback, row, name, t);
                            // empty text and the handler's "no date" (DateTime.MinValue) are no value; a date goes into a text column as the commit writes dates
                            if ("".Equals(v) || DateTime.MinValue.Equals(v)) v = null;
                            t[name] = v is DateTime && target.Columns[name].DataType == typeof(string) ? ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss") : v ?? DBNull.Value;
                        }
                        if (e.Columns.All(c => t.IsNull((string)c.Attribute("name")))) continue; // a blank row is not made
                        callback = "insert";
                        target.Rows.Add(t);
                        commit?.Invoke(t);
                    }
                    catch (Exception ex)
                    {
                        Errors.Rows.Add(e.Target, source.Rows.IndexOf(row) + 1, callback, (ex.InnerException ?? ex).Message);
                    }
                }
            }
        }
    }
}

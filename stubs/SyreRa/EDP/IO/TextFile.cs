// Stand-in for the host's delimited-text loader: the first line names the columns; each further
// line becomes a row of the table (columns matched by name, others skipped).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;

namespace SyreRa.EDP.IO
{
    public static class TextFile
    {
        public static bool LoadFile(string filename, EddTable table)
        {
            string ext = Path.GetExtension(filename).ToLowerInvariant();
            return LoadFile(filename, table, ext == ".csv" ? ',' : '\t', '"');
        }

        public static bool LoadFile(string filename, EddTable table, char delimiter, char textQualifier)
        {
            if (table == null) return false;
            string[] lines = File.ReadAllLines(filename);
            if (lines.Length == 0) return false;
            List<string> names = Split(lines[0], delimiter, textQualifier);
            table.Filename = filename;
            table.FileExtension = Path.GetExtension(filename);
            table.InitializeLoad();
            try
            {
                for (int i = 1; i < lines.Length; i++)
                {
                    if (lines[i].Trim().Length == 0) continue;
                    List<string> values = Split(lines[i], delimiter, textQualifier);
                    DataRow row = table.NewRow();
                    for (int c = 0; c < names.Count && c < values.Count; c++)
                        if (table.Columns.Contains(names[c]) && values[c].Length > 0) row[names[c]] = values[c];
                    table.Rows.Add(row);
                }
            }
            finally { table.FinalizeLoad(); }
            return true;
        }

        public static List<string> Split(string line, char delimiter, char qualifier)
        {
            var parts = new List<string>();
            var cur = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < line.Length; i++)
            {
                char ch = line[i];
                if (ch == qualifier && quoted && i + 1 < line.Length && line[i + 1] == qualifier) { cur.Append(ch); i++; }
                else if (ch == qualifier) quoted = !quoted;
                else if (ch == delimiter && !quoted) { parts.Add(cur.ToString().Trim()); cur.Clear(); }
                else cur.Append(ch);
            }
            parts.Add(cur.ToString().Trim());
            return parts;
        }
    }
}

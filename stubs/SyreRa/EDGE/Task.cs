// Stand-in for the host's task: a task code (of a task row of the EDD), deleting its data for sign-and-submit.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class Task : IComparable<Task>
    {
        public Task(string taskCode) { TaskCode = taskCode; }
        /// <summary>The task of a task row (its task code) or of a scheduled SPM task row (its scheduled task code).</summary>
        public Task(DataRow row, FormatInfoEQEDD fi) { Row = row; TaskCode = Convert.ToString(row[row.Table.Columns.Contains(fi.GetTaskCodeKey()) ? fi.GetTaskCodeKey() : fi.GetSPMTaskColKey()]); }
        public DataRow Row { get; private set; }
        public string TaskCode { get; private set; }
        /// <summary>Deletes the rows of every table keyed by this task's code.</summary>
        public void DeleteTaskData(EddFormatDefinition edd, FormatInfoEQEDD fi)
        {
            string key = fi.GetTaskCodeKey();
            foreach (DataTable t in edd.Tables)
                if (t.Columns.Contains(key))
                    foreach (DataRow r in t.Select().Where(r => !edd.IsCommentRow(r) && Convert.ToString(r[key]) == TaskCode)) r.Delete();
        }
        /// <summary>Deletes the rows of tasks not in the list.</summary>
        public static void DeleteOtherTaskRows(List<Task> tasks, EddFormatDefinition edd, FormatInfoEQEDD fi)
        {
            string key = fi.GetTaskCodeKey();
            var keep = new HashSet<string>(tasks.Select(t => t.TaskCode));
            foreach (DataTable t in edd.Tables)
                if (t.Columns.Contains(key))
                    foreach (DataRow r in t.Select().Where(r => !edd.IsCommentRow(r) && !r.IsNull(key) && !keep.Contains(Convert.ToString(r[key])))) r.Delete();
        }
        public int CompareTo(Task other) { return string.Compare(TaskCode, other == null ? null : other.TaskCode, StringComparison.Ordinal); }
        public override bool Equals(object obj) { var t = obj as Task; return t != null && t.TaskCode == TaskCode; }
        public override int GetHashCode() { return (TaskCode ?? "").GetHashCode(); }
        public override string ToString() { return TaskCode; }
    }
}

// Stand-in for the host's task chooser: the tasks of the opened EDD (task codes of Task_v1).
using System.Collections.Generic;
using System.Data;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public class TaskChooser
    {
        private readonly Main _main;
        public TaskChooser(Main main) { _main = main; }

        public List<Task> GetTasks()
        {
            var tasks = new List<Task>();
            EddFormatDefinition edd = _main.Edd;
            if (edd != null && edd.Tables.Contains("Task_v1") && edd.Tables["Task_v1"].Columns.Contains("task_code"))
                foreach (DataRow r in edd.Tables["Task_v1"].Rows)
                    if (r.RowState != DataRowState.Deleted && !r.IsNull("task_code"))
                        tasks.Add(new Task { TaskCode = r["task_code"].ToString() });
            return tasks;
        }
    }
}

// Stand-in for the host's task chooser: a drop-down of the EDD's task codes; the chosen one is the current task.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class ucTaskChooserMini : ComboBox, IApplicationComponentTaskChooser
    {
        private readonly List<Task> _tasks = new List<Task>();

        public ucTaskChooserMini() { DropDownStyle = ComboBoxStyle.DropDownList; }

        /// <summary>Lists the task codes found in the EDD's task_code columns.</summary>
        public void Fill(DataSet edd)
        {
            var codes = edd.Tables.Cast<DataTable>().Where(t => t.Columns.Contains("task_code"))
                .SelectMany(t => t.Rows.Cast<DataRow>()).Where(r => r.RowState != DataRowState.Deleted && !r.IsNull("task_code"))
                .Select(r => r["task_code"].ToString()).Distinct();
            foreach (var code in codes) if (!_tasks.Any(t => t.TaskCode == code)) _tasks.Add(new Task(code));
            Items.Clear();
            Items.AddRange(_tasks.ToArray());
        }

        public void SetTask(Task task)
        {
            if (!_tasks.Contains(task)) { _tasks.Add(task); Items.Add(task); }
            SelectedItem = task;
        }

        public Task GetTask() { return SelectedItem as Task; }
        public string GetTaskCode() { var task = GetTask(); return task == null ? null : task.TaskCode; }
        public event EventHandler AfterTaskSelected;
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); AfterTaskSelected?.Invoke(this, e); }
        public List<Task> GetTasks() { return new List<Task>(_tasks); }
    }
}

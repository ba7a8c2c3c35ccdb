// Stand-in for the host's task helper: pick one of the tasks, or type a new task code.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE.Extra.Forms;

namespace SyreRa.EDGE.Helpers
{
    public static class TaskHelper
    {
        public static Task SelectOrCreate(ref Format format, bool allowCreate, string message, bool select, ref List<Task> tasks)
        {
            if (select && tasks != null && tasks.Count > 0)
                using (var dlg = new ChooseDialog(message, tasks.Select(t => t.TaskCode)))
                    if (dlg.ShowDialog() == DialogResult.OK && dlg.Choice != null)
                        return tasks.First(t => t.TaskCode == dlg.Choice);
            if (!allowCreate) return null;
            string code = Microsoft.VisualBasic.Interaction.InputBox(message);
            if (string.IsNullOrEmpty(code)) return null;
            var task = new Task { TaskCode = code };
            if (tasks != null) tasks.Add(task);
            return task;
        }
    }
}

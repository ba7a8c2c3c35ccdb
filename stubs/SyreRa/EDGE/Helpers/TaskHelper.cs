// Stand-in for the host's task helper: asks for a task (chosen from the list or typed new) and makes it the current task.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE.Forms;
namespace SyreRa.EDGE.Helpers
{
    public static class TaskHelper
    {
        public static Task SelectOrCreate(ref Format format, bool allowCreate, string message, bool setCurrent, ref List<Task> tasks)
        {
            using (var dialog = new Form { Text = message, Width = 360, Height = 120, FormBorderStyle = FormBorderStyle.FixedDialog })
            {
                var combo = new ComboBox { Dock = DockStyle.Top, DropDownStyle = allowCreate ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
                combo.Items.AddRange((tasks ?? new List<Task>()).Select(t => (object)t.TaskCode).ToArray());
                var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
                dialog.Controls.Add(combo);
                dialog.Controls.Add(ok);
                dialog.AcceptButton = ok;
                if (dialog.ShowDialog() != DialogResult.OK || string.IsNullOrEmpty(combo.Text)) return null;
                var task = (tasks ?? new List<Task>()).FirstOrDefault(t => t.TaskCode == combo.Text) ?? new Task(combo.Text);
                if (tasks != null && !tasks.Contains(task)) tasks.Add(task);
                if (setCurrent && Main.GetInstance() != null) ((ucTaskChooserMini)Main.GetInstance().GetTaskChooser()).SetTask(task);
                return task;
            }
        }
    }
}

// Stand-in for the host's question dialog: a prompt with one text box (maxLength 0 = no limit).
using System.Windows.Forms;

namespace SyreRa.EDGE.Forms
{
    public static class QuestionDialog
    {
        public static DialogResult ShowQuestionDialog(string title, string prompt, ref string value, int maxLength)
        {
            using (var form = new Form { Text = title, Width = 420, Height = 150, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent })
            {
                var label = new Label { Text = prompt, Left = 10, Top = 10, Width = 390 };
                var box = new TextBox { Name = "answer", Text = value, Left = 10, Top = 35, Width = 390, MaxLength = maxLength > 0 ? maxLength : 32767 };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 240, Top = 70 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 325, Top = 70 };
                form.Controls.AddRange(new Control[] { label, box, ok, cancel });
                form.AcceptButton = ok; form.CancelButton = cancel;
                DialogResult result = form.ShowDialog();
                if (result == DialogResult.OK) value = box.Text;
                return result;
            }
        }
    }
}

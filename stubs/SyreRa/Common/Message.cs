// Stand-in for the host's message box.
using System;
using System.Windows.Forms;
namespace SyreRa.Common
{
    public static class Message
    {
        public enum Type { Information, Warning, Error, Question }
        public static DialogResult Show(string text, Type type, string caption, MessageBoxButtons buttons, MessageBoxDefaultButton defaultButton)
        {
            var icon = type == Type.Error ? MessageBoxIcon.Error : type == Type.Warning ? MessageBoxIcon.Warning : type == Type.Question ? MessageBoxIcon.Question : MessageBoxIcon.Information;
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        }
        public static void Show(string text) { MessageBox.Show(text); }
        public static DialogResult Show(Exception ex) { return MessageBox.Show(ex.Message, ex.GetType().Name, MessageBoxButtons.OK, MessageBoxIcon.Error); }
    }
}

// Stand-in for the host's message box helper.
using System;
using System.Windows.Forms;

namespace SyreRa.Common
{
    public static class Message
    {
        public static void Show(string text) { MessageBox.Show(text); }
        public static void Show(Exception ex) { MessageBox.Show(ex.Message, ex.GetType().Name, MessageBoxButtons.OK, MessageBoxIcon.Error); }
    }
}

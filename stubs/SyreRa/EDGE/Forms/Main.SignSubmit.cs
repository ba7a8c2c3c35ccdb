// Stand-in for the host main window's Sign & Submit command: the format info prepares a copy of the
// EDD (the open EDD stays as it is), then the format package's SignSubmit dialog signs it and saves
// or submits it.
using System.Data;
using System.Windows.Forms;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        private void AddSignSubmitCommand()
        {
            FileMenu.DropDownItems.Add("Sign && S&ubmit...", null, (s, e) => SignAndSubmit());
        }

        public void SignAndSubmit()
        {
            Validate();
            var edd = new EddFormatDefinition(Edd.Filename) { CustomHandler = Edd.CustomHandler, CommentIndicator = Edd.CommentIndicator };
            edd.Merge(Edd);
            edd.AcceptChanges(); // the rows the EDD shows, each new to the copy (the preparation deletes them at once)
            foreach (DataTable t in edd.Tables) foreach (DataRow r in t.Rows) r.SetAdded();
            bool loadEdp = false;
            if (!Format.FormatInfo.PrepareForSignAndSubmit(ref edd, ref loadEdp)) return;
            using (var dialog = (Form)System.Activator.CreateInstance(Format.FormatInfo.GetType().Assembly.GetType("SignSubmit", true), edd))
                dialog.ShowDialog(this);
        }
    }
}

// Stand-in for the host's EDP options dialog: the general options (comment indicators of EDD rows); it
// lists the option files in the EDP folder beside the program.
using System.IO;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public class EdpOptions : Form
    {
        public class General { public string[] CommentIndicator { get; set; } = { "#" }; }
        public General GeneralOptions { get; } = new General();

        public EdpOptions()
        {
            string folder = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "EDP");
            var list = new ListBox { Dock = DockStyle.Fill };
            if (Directory.Exists(folder)) list.Items.AddRange(Directory.GetFiles(folder, "*.xml").Select(Path.GetFileName).ToArray());
            Text = "EDP options - " + folder; Width = 500; Height = 300; StartPosition = FormStartPosition.CenterParent;
            Controls.Add(list);
        }
    }
}

// Stand-in for the host's tab form: a form shown as a tab of the main window, driven by the format/EDD events.
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public interface ITabForm : IFormatHandlers
    {
        string Name { get; }
        bool Enabled { get; set; }
        Form Form { get; }
        ToolTip GetToolTip();
        void Handler_AfterTabSelected(object sender, ITabForm selectedTab);
        void Print();
    }
}

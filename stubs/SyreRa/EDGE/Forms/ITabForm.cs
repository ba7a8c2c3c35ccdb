// Stand-in for the host's tab form: a form shown as a tab of the main window and told of format, EDD, tab, location and task events.
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public interface ITabForm
    {
        string Name { get; set; }
        bool Enabled { get; set; }
        Form Form { get; }
        ToolTip GetToolTip();
        void Print();
        void Handler_AfterFormatOpened(object sender, EventArgsFormat e);
        void Handler_BeforeEddOpen(object sender, EventArgsEdd e);
        void Handler_AfterEddOpen(object sender, EventArgsEdd e);
        void Handler_BeforeEddSave(object sender, EventArgsEdd e);
        void Handler_AfterEddClosed(object sender, EventArgsEdd e);
        void Handler_AfterTabSelected(object sender, ITabForm selectedTab);
        void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser locationChooser);
        void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e);
        void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e);
    }
}

// Stand-in for the host's tab form interface: a tab of the main window, told of EDD events.
namespace SyreRa.EDGE.Forms
{
    public interface ITabForm
    {
        string Name { get; set; }
        void Handler_BeforeEddOpen(object sender, EventArgsEdd e);
        void Handler_AfterEddOpen(object sender, EventArgsEdd e);
    }
}

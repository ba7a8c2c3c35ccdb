// Stand-in for the host's format and EDD events a tab form or component receives.
namespace SyreRa.EDGE.Forms
{
    public interface IFormatHandlers
    {
        void Handler_AfterFormatOpened(object sender, EventArgsFormat e);
        void Handler_BeforeEddOpen(object sender, EventArgsEdd e);
        void Handler_AfterEddOpen(object sender, EventArgsEdd e);
        void Handler_BeforeEddSave(object sender, EventArgsEdd e);
        void Handler_AfterEddClosed(object sender, EventArgsEdd e);
        void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e);
        void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e);
        void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser locationChooser);
    }
}

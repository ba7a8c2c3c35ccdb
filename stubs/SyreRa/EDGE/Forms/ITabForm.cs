// Stand-in for the host's tab form interface (a form shown as a tab of the main window).
namespace SyreRa.EDGE.Forms
{
    public interface ITabForm
    {
    }
}

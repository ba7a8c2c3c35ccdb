// Stand-in for the host's tab marker interface.
namespace SyreRa.EDGE.Forms
{
    public interface ITab
    {
    }
}

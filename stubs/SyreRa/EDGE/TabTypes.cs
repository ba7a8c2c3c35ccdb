// Stand-in for the host's kinds of tab.
namespace SyreRa.EDGE
{
    public enum TabTypes { Standard, Custom }
}

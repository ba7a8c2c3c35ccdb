// Stand-in for the host's delegate called when a value is typed with no row to hold it.
namespace SyreRa.EDGE
{
    public delegate void NoRowPresentForDataEntryEventHandler(IControlRowBinder sender, string value);
}

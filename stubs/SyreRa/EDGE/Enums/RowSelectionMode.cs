// Stand-in for the host's grid row selection mode.
namespace SyreRa.EDGE.Enums
{
    public enum RowSelectionMode { All, Invert, None }
}

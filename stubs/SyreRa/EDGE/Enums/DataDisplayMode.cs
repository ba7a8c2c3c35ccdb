// Stand-in for the host's grid display mode.
namespace SyreRa.EDGE.Enums
{
    public enum DataDisplayMode { Grid, Card }
}

// Stand-in for the Infragistics properties of one placement of a tool.
namespace Infragistics.Win.UltraWinToolbars
{
    public class InstanceProps
    {
        public bool IsFirstInGroup { get; set; }
    }
}

// Stand-in for the Infragistics enumeration GradientStyle.
namespace Infragistics.Win
{
    public enum GradientStyle { Default, None, Vertical, Horizontal }
}

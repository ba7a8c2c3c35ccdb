// Stand-in for the Infragistics enum GradientStyle.
namespace Infragistics.Win
{
    public enum GradientStyle { Default, None, Vertical, Horizontal }
}

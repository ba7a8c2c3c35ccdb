// Stand-in for the Infragistics enum UIElementButtonStyle.
namespace Infragistics.Win
{
    public enum UIElementButtonStyle { Default, Flat }
}

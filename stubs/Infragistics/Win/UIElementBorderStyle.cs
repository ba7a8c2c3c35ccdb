// Stand-in for the Infragistics enum UIElementBorderStyle.
namespace Infragistics.Win
{
    public enum UIElementBorderStyle { Default, None, Solid, Dotted, Dashed, Rounded1, Raised, Inset }
}

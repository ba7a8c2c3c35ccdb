// Stand-in for the Infragistics enum ButtonDisplayStyle.
namespace Infragistics.Win
{
    public enum ButtonDisplayStyle { OnMouseEnter, Always }
}

// Stand-in for the Infragistics enumeration GradientAlignment.
namespace Infragistics.Win
{
    public enum GradientAlignment { Default, Element, Client, Form }
}

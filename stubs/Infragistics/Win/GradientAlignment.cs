// Stand-in for the Infragistics enum GradientAlignment.
namespace Infragistics.Win
{
    public enum GradientAlignment { Default, Element, Client, Form }
}

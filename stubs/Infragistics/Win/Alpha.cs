// Stand-in for the Infragistics enum Alpha.
namespace Infragistics.Win
{
    public enum Alpha { Default, Opaque, Transparent }
}

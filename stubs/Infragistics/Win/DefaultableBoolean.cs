// Stand-in for the Infragistics enumeration DefaultableBoolean.
namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
}

// Stand-in for the Infragistics enum DefaultableBoolean.
namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
}

// Stand-in for the Infragistics enum HAlign.
namespace Infragistics.Win
{
    public enum HAlign { Default, Left, Center, Right }
}

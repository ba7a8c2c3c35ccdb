// Stand-in for the Infragistics enum VAlign.
namespace Infragistics.Win
{
    public enum VAlign { Default, Top, Middle, Bottom }
}

// Stand-in for the Infragistics enumeration HeaderStyle.
namespace Infragistics.Win
{
    public enum HeaderStyle { Default, Standard, WindowsXPCommand, XPThemed }
}

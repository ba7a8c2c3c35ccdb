// Stand-in for the Infragistics enum HeaderStyle.
namespace Infragistics.Win
{
    public enum HeaderStyle { Default, WindowsXPCommand, Standard, XPThemed }
}

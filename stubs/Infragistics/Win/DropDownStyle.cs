// Stand-in for the Infragistics enumeration DropDownStyle.
namespace Infragistics.Win
{
    public enum DropDownStyle { Default, DropDown, DropDownList }
}

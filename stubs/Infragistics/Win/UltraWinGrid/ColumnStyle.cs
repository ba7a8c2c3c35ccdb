// Stand-in for the Infragistics grid enumeration ColumnStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ColumnStyle { Default, Edit, DropDown, DropDownList, DropDownValidate, CheckBox }
}

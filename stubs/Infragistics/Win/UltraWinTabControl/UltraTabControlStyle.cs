// Stand-in for the Infragistics tab control enumeration UltraTabControlStyle.
namespace Infragistics.Win.UltraWinTabControl
{
    public enum UltraTabControlStyle { Default, Flat, Wizard, PropertyPage, Office2007Ribbon, WindowsVista }
}

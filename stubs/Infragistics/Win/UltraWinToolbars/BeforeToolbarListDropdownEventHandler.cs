// Stand-in for the Infragistics toolbar list drop-down delegate.
namespace Infragistics.Win.UltraWinToolbars
{
    public delegate void BeforeToolbarListDropdownEventHandler(object sender, BeforeToolbarListDropdownEventArgs e);
}

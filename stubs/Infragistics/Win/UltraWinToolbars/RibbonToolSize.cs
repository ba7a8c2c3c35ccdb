// Stand-in for the Infragistics toolbar enumeration RibbonToolSize.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum RibbonToolSize { Default, ImageOnly, Normal, Large }
}

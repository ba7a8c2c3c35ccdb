// Stand-in for the Infragistics toolbar enumeration LabelMenuDisplayStyle.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum LabelMenuDisplayStyle { Default, Text, Header }
}

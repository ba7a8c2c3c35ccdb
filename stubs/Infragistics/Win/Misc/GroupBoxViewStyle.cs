// Stand-in for the Infragistics group box enumeration GroupBoxViewStyle.
namespace Infragistics.Win.Misc
{
    public enum GroupBoxViewStyle { Default, Office2000, Office2003, XP, VisualStudio2005, Office2007 }
}

// Stand-in for the Infragistics enumeration EmbeddableElementDisplayStyle.
namespace Infragistics.Win
{
    public enum EmbeddableElementDisplayStyle { Default, Standard, Office2007 }
}

// Stand-in for the Infragistics enumeration TextTrimming.
namespace Infragistics.Win
{
    public enum TextTrimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }
}

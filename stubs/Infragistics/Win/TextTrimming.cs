// Stand-in for the Infragistics enum TextTrimming.
namespace Infragistics.Win
{
    public enum TextTrimming { Default, None, EllipsisCharacter, Character, Word, EllipsisWord, EllipsisPath }
}

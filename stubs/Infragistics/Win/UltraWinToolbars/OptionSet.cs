// Stand-in for the Infragistics option set grouping state buttons.
namespace Infragistics.Win.UltraWinToolbars
{
    public class OptionSet
    {
        public OptionSet(string key) { Key = key; }
        public string Key { get; private set; }
    }
}

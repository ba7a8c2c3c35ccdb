// Stand-in for the Infragistics tabs of a tab control.
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTabsCollection : List<UltraTab>
    {
        private readonly UltraTabControl _owner;
        internal UltraTabsCollection(UltraTabControl owner) { _owner = owner; }
        /// <summary>
        /// Only AddRange shows tabs here; tabs added by Add stay hidden, unlike Infragistics.
        /// </summary>
        public new void AddRange(IEnumerable<UltraTab> tabs)
        {
            foreach (var t in tabs) { t.Owner = _owner; Add(t); }
            _owner.ShowPages();
        }
    }
}

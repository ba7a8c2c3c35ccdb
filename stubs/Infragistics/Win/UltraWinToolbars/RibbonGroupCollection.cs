// Stand-in for the Infragistics ribbon groups of a tab, by key.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
namespace Infragistics.Win.UltraWinToolbars
{
    public class RibbonGroupCollection : IEnumerable<RibbonGroup>
    {
        private readonly List<RibbonGroup> _groups = new List<RibbonGroup>();
        /// <summary>
        /// A key that no group has gives null in this stub, unlike Infragistics, whose keyed
        /// collections throw.
        /// </summary>
        public RibbonGroup this[string key] { get { return _groups.FirstOrDefault(g => g.Key == key); } }
        public RibbonGroup this[int index] { get { return _groups[index]; } }
        public int Count { get { return _groups.Count; } }
        public void Add(RibbonGroup group) { _groups.Add(group); }
        public void AddRange(RibbonGroup[] groups) { _groups.AddRange(groups); }
        public IEnumerator<RibbonGroup> GetEnumerator() { return _groups.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

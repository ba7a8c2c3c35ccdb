// Stand-in for the Infragistics toolbars of a manager.
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsCollection : List<UltraToolbar>
    {
        private readonly UltraToolbarsManager _manager;
        public UltraToolbarsCollection(UltraToolbarsManager manager) { _manager = manager; }
        public new void AddRange(IEnumerable<UltraToolbar> toolbars)
        {
            foreach (var toolbar in toolbars) { toolbar.Manager = _manager; Add(toolbar); }
            _manager.Refresh();
        }
    }
}

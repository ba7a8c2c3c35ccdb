// Stand-in for the Infragistics tools of a manager, toolbar or menu; a tool added by key is the manager's tool of that key; keys are not case-sensitive.
using System.Collections.Generic;
using System.Linq;
namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolsCollection : List<ToolBase>
    {
        private readonly object _owner;
        public ToolsCollection(object owner) { _owner = owner; }

        internal UltraToolbarsManager Manager
        {
            get
            {
                var manager = _owner as UltraToolbarsManager;
                if (manager != null) return manager;
                var tool = _owner as ToolBase;
                var toolbar = _owner as UltraToolbar;
                return tool != null ? tool.Manager : toolbar != null ? toolbar.Manager : null;
            }
        }

        public ToolBase this[string key] { get { return this.First(t => string.Equals(t.Key, key, System.StringComparison.OrdinalIgnoreCase)); } }
        public bool Exists(string key) { return this.Any(t => string.Equals(t.Key, key, System.StringComparison.OrdinalIgnoreCase)); }

        public new void Add(ToolBase tool) { base.Add(tool); Changed(); }
        public new void AddRange(IEnumerable<ToolBase> tools) { base.AddRange(tools); Changed(); }
        public new bool Remove(ToolBase tool) { bool removed = base.Remove(tool); Changed(); return removed; }
        public new void Clear() { base.Clear(); Changed(); }
        public ToolBase AddTool(string key) { var tool = Manager.Tools[key]; Add(tool); return tool; }
        public ToolBase InsertTool(int index, string key) { var tool = Manager.Tools[key]; Insert(index, tool); Changed(); return tool; }

        private void Changed()
        {
            var manager = Manager;
            if (manager == null) return;
            if (_owner == manager) foreach (var tool in this) tool.Manager = manager;
            manager.Refresh();
        }
    }
}

// Stand-in for the Infragistics tool list, by key.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolsCollection : IEnumerable<ToolBase>
    {
        private readonly List<ToolBase> _tools = new List<ToolBase>();
        public ToolBase this[string key] { get { return _tools.FirstOrDefault(t => string.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public ToolBase this[int index] { get { return _tools[index]; } }
        public int Count { get { return _tools.Count; } }
        public bool Exists(string key) { return this[key] != null; }
        public void Add(ToolBase tool) { _tools.Add(tool); }
        public void AddRange(ToolBase[] tools) { _tools.AddRange(tools); }
        public void Remove(ToolBase tool) { _tools.Remove(tool); }
        public void Clear() { _tools.Clear(); }
        public IEnumerator<ToolBase> GetEnumerator() { return _tools.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

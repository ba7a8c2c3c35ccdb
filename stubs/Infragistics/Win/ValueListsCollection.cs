// Stand-in for the Infragistics collection of value lists, keyed by name.
using System.Collections.Generic;

namespace Infragistics.Win
{
    public class ValueListsCollection
    {
        private readonly Dictionary<string, ValueList> _lists = new Dictionary<string, ValueList>();
        public ValueList Add(string key) { var list = new ValueList(key); _lists.Add(key, list); return list; }
        public ValueList this[string key] { get { return _lists[key]; } }
    }
}

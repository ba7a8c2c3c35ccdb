// Stand-in for the Infragistics column collection of a band.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly List<UltraGridColumn> _columns;
        private readonly Func<UltraGridColumn> _add;
        public ColumnsCollection(List<UltraGridColumn> columns, Func<UltraGridColumn> add) { _columns = columns; _add = add; }
        public UltraGridColumn this[string key] { get { return _columns.First(c => c.Key == key); } }
        public UltraGridColumn this[int index] { get { return _columns[index]; } }
        public int Count { get { return _columns.Count; } }
        public bool Exists(string key) { return _columns.Any(c => c.Key == key); }
        public UltraGridColumn Add() { return _add(); }
        public IEnumerator<UltraGridColumn> GetEnumerator() { return _columns.GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

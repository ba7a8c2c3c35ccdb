// Stand-in for the Infragistics enumerator over grid rows.
using System.Collections;
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinGrid
{
    public class RowEnumerator : IEnumerator<UltraGridRow>
    {
        private readonly IEnumerator<UltraGridRow> _rows;
        internal RowEnumerator(IEnumerable<UltraGridRow> rows) { _rows = rows.GetEnumerator(); }
        public UltraGridRow Current { get { return _rows.Current; } }
        object IEnumerator.Current { get { return Current; } }
        public bool MoveNext() { return _rows.MoveNext(); }
        public void Reset() { _rows.Reset(); }
        public void Dispose() { _rows.Dispose(); }
    }
}

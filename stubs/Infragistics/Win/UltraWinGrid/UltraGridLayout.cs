// Stand-in for the Infragistics grid layout: value lists and the (single) band of a grid or combo.
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridLayout
    {
        public UltraGridLayout(UltraGridBand band) { Bands = new List<UltraGridBand> { band }; }
        public ValueListsCollection ValueLists { get; } = new ValueListsCollection();
        public List<UltraGridBand> Bands { get; private set; }
        /// <summary>
        /// These settings, down to ViewStyleBand, are only stored here; in Infragistics they change
        /// how the grid looks and behaves.
        /// </summary>
        public NewColumnLoadStyle NewColumnLoadStyle { get; set; }
        public Appearance Appearance { get; set; }
        public AutoFitStyle AutoFitStyle { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public DefaultableBoolean CaptionVisible { get; set; }
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public bool UseFixedHeaders { get; set; }
        public ViewStyle ViewStyle { get; set; }
        public ViewStyleBand ViewStyleBand { get; set; }
        public void PerformAutoResizeColumns(bool sizeHiddenColumns, PerformAutoSizeType type) { Bands[0].PerformAutoResizeColumns(sizeHiddenColumns, type); }
    }

    public enum NewColumnLoadStyle { Show, Hide }
    public enum PerformAutoSizeType { None, VisibleRows, AllRowsInBand }
}

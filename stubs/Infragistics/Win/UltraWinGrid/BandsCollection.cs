// Stand-in for the Infragistics grid bands: the grid shows one band, its data table.
namespace Infragistics.Win.UltraWinGrid
{
    public class BandsCollection
    {
        private readonly UltraGridBand _band;
        internal BandsCollection(UltraGrid grid) { _band = new UltraGridBand(grid); }
        public UltraGridBand this[int index] { get { return _band; } }
        public int Count { get { return 1; } }
    }
}

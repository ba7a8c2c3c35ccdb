// Stand-in for the host's grid selection follower: raises AfterSelectChange once per grid selection change.
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.EDGE.Helpers
{
    public class UltraGridHelper_SelectionReducer
    {
        public UltraGridHelper_SelectionReducer(UltraGrid grid) { grid.AfterSelectChange += (s, e) => AfterSelectChange?.Invoke(s, e); }
        public event AfterSelectChangeEventHandler AfterSelectChange;
    }
}

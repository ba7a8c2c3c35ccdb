// Stand-in for the Infragistics calculation manager: a component doing nothing here.
namespace Infragistics.Win.UltraWinCalcManager
{
    public class UltraCalcManager : System.ComponentModel.Component
    {
        public UltraCalcManager(System.ComponentModel.IContainer container) { container.Add(this); }
    }
}

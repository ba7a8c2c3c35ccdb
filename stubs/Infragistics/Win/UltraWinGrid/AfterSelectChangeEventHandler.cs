// Stand-in for the Infragistics grid event delegate AfterSelectChangeEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void AfterSelectChangeEventHandler(object sender, AfterSelectChangeEventArgs e);
}

using Syrera.EDGE.Extra.Forms;
using Syrera.EDGE.Extra.Helpers;
using Infragistics.Win.UltraWinGrid;
using System.Windows.Forms;

namespace EDGE.CustomForms.Helpers
{
  /// <summary>
  /// Adds nothing, and exposes the base helper under this namespace.
  /// </summary>
  public class GridSizer : Syrera.EDGE.Extra.Helpers.GridSizer
  { }
}

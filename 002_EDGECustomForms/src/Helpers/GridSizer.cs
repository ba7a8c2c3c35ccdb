/*
 * Exposes the library's GridSizer under this namespace, adding no members.
 */
using SyreRa.EDGE.Extra.Helpers;
using Infragistics.Win.UltraWinGrid;
using System.Windows.Forms;

namespace EDGE.CustomForms.Helpers
{
  public class GridSizer : SyreRa.EDGE.Extra.Helpers.GridSizer
  { }
}

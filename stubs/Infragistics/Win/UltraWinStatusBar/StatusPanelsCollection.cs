// Stand-in for the Infragistics status panels, by key.
using System.Collections.Generic;
namespace Infragistics.Win.UltraWinStatusBar
{
    public class StatusPanelsCollection : List<UltraStatusPanel>
    {
        public UltraStatusPanel this[string key] { get { return Find(p => p.Key == key); } }
    }
}

// Stand-in for the host's small grid toolbar: raises an action per button.
using System;
using System.Windows.Forms;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms
{
    public class ucGridMenu : ToolStrip
    {
        public enum GridMenuActions { GridMenuAction_addRow, GridMenuAction_deleteRow, GridMenuAction_contractMagSPM_connect_to_print, NextLocation }
        public delegate void GridMenuActionEventHandler(object sender, GridMenuActions action);
        public event GridMenuActionEventHandler GridMenuAction;
        private DataTableProxyMulti _proxy;
        public ucGridMenu()
        {
            GripStyle = ToolStripGripStyle.Hidden;
            foreach (GridMenuActions a in Enum.GetValues(typeof(GridMenuActions)))
            {
                var action = a;
                var b = new ToolStripButton(a.ToString().Replace("GridMenuAction_", "")) { Name = a.ToString() };
                b.Click += (s, e) => RaiseEventFor(action);
                Items.Add(b);
            }
        }
        public void HideTool(GridMenuActions action) { Items[action.ToString()].Visible = false; }
        public void AssignProxyMulti(DataTableProxyMulti proxy) { _proxy = proxy; }
        public void RaiseEventFor(GridMenuActions action)
        {
            if (action == GridMenuActions.GridMenuAction_deleteRow && _proxy != null) _proxy.RemoveRows();
            GridMenuAction?.Invoke(this, action);
        }
    }
}

namespace EDGE.CustomForms.Forms
{
    using System.Collections.Generic;
    using System.Data;
    using System.Windows.Forms;
    using EDGE.CustomForms.Controls;
    using SyreRa.EDGE;

    /// <summary>
    /// Dialog editing the given columns of one row, each through a ProxyControl bound to the row, so
    /// edits go straight into the row. OK or Cancel is the caller's to act on.
    /// </summary>
    public class DataInput : Form
    {
        public DataInput(Format edgeFormat, string tableName, DataRow row, List<string> fields)
        {
            Text = tableName;
            Width = 420;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoScroll = true };
            foreach (var field in fields)
            {
                var proxyControl = new ProxyControl();
                proxyControl.Width = 380;
                proxyControl.ProxySectionName = tableName;
                proxyControl.ProxySectionField = field;
                proxyControl.EdgeFormat = edgeFormat;
                proxyControl.DisplayRow(row);
                panel.Controls.Add(proxyControl);
            }
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel });
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(ok);
            Controls.Add(panel);
            Controls.Add(buttons);
            AcceptButton = ok;
            Height = 90 + fields.Count * 40;
        }
    }
}

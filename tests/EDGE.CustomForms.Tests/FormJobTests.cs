using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using EDGE.CustomForms.Controls;
using EDGE.CustomForms.Forms;
using Xunit;

public class FormJobTests
{
    [Fact]
    public void ActivityFormPagesReadingsByDateMakesNewOnesAndPushesMeasuredBy()
    {
        using (var host = new Host("ActivityForm|activity_form", "Flow", "ActivityForm|activity_form_Flow", "Flow|False|False"))
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Flow", "parameter_code", "flow_rate", "parameter_value", "4.5", "measurement_date", "2024-01-01");
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Flow", "parameter_code", "flow_rate", "parameter_value", "5.5", "measurement_date", "2024-02-01");
            var form = host.Show<ActivityForm>("ActivityForm", "MW-1");
            var rate = ProxyControl.GetProxyControls(form).First(p => "flow_rate".Equals(p.Tag));
            Assert.Equal("5.5", rate.ProxyFormControl.Text);
            Assert.True(Host.All<NavigationControl>(form).First().Visible);

            Host.Click(form, "(1)>");
            Host.Click(form, "<(1)");
            Assert.Equal("4.5", rate.ProxyFormControl.Text);

            Host.Click(form, "New");
            var rows = host.Table("LocationParameter_v1").Select("parameter_code = 'flow_state'");
            Assert.Single(rows);
            Assert.Equal("MW-1", rows[0]["sys_loc_code"]);

            var measuredBy = ProxyControl.GetProxyControls(form).First(p => p.ProxySectionField == "measured_by");
            measuredBy.ProxyFormControl.Text = "JS";
            Assert.Equal("JS", rows[0]["measured_by"]);
        }
    }
}

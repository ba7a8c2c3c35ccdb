// Stand-in for the Infragistics toolbar tool: a key and its shared properties.
namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolBase
    {
        public ToolBase(string key) { Key = key; }
        public string Key { get; private set; }
        public object Tag { get; set; }
        public SharedProps SharedProps { get; } = new SharedProps();
        public SharedProps SharedPropsInternal { get { return SharedProps; } }
        public InstanceProps InstanceProps { get; } = new InstanceProps();
        public UltraToolbarsManager ToolbarsManager { get; internal set; }
        public string ForceApplyResources { get; set; }
    }
}

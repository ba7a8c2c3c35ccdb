// Stand-in for the Infragistics base of every toolbar tool: key, tag, properties.
namespace Infragistics.Win.UltraWinToolbars
{
    public abstract class ToolBase
    {
        protected ToolBase(string key) { Key = key; SharedPropsInternal = new SharedProps(this); }
        public string Key { get; private set; }
        public object Tag { get; set; }
        public string ForceApplyResources { get; set; }
        public SharedProps SharedPropsInternal { get; private set; }
        public SharedProps SharedProps { get { return SharedPropsInternal; } }
        public InstanceProps InstanceProps { get; } = new InstanceProps();
        internal UltraToolbarsManager Manager { get; set; }
        internal void Changed() { if (Manager != null) Manager.Refresh(); }
    }
}

// Stand-in for the host's configuration-tool interface: shown on the host's main window.
namespace SyreRa.EDGE
{
    public interface IEdgeConfigTool
    {
        void Show(ref SyreRa.EDGE.Forms.Main mainForm);
    }
}

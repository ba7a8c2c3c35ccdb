// Stand-in for the host's plug-in interface: a command the host lists (name, image) and runs.
namespace SyreRa.EDGE
{
    public interface IPluginForm
    {
        bool Execute();
        string GetName();
        System.Drawing.Image GetImage();
    }
}

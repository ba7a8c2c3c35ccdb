// Stand-in for the host's task chooser.
namespace SyreRa.EDGE
{
    public interface IApplicationComponentTaskChooser
    {
        string GetTaskCode();
    }
}

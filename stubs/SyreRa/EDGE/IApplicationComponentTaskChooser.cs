// Stand-in for the host's task chooser of the main window.
using System.Collections.Generic;
namespace SyreRa.EDGE
{
    public interface IApplicationComponentTaskChooser
    {
        Task GetTask();
        string GetTaskCode();
        List<Task> GetTasks();
    }
}

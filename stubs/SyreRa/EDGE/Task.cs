// Stand-in for the host's field task (a task code of the EDD's tasks).
namespace SyreRa.EDGE
{
    public class Task
    {
        public Task() { }
        public Task(string taskCode) { TaskCode = taskCode; }
        public string TaskCode { get; set; }
        public override string ToString() { return TaskCode; }
    }
}

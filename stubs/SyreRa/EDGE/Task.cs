// Stand-in for the host's task (a field task code).
namespace SyreRa.EDGE
{
    public class Task
    {
        public Task(string taskCode) { TaskCode = taskCode; }
        public string TaskCode { get; private set; }
        public override string ToString() { return TaskCode; }
    }
}

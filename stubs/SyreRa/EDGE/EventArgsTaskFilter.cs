// Stand-in for the host's event data of a task filter change.
using System;
namespace SyreRa.EDGE
{
    public class EventArgsTaskFilter : EventArgs
    {
    }
}

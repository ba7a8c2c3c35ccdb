// Stand-in for the host's task filter event arguments.
using System;
namespace SyreRa.EDGE
{
    public class EventArgsTaskFilter : EventArgs
    {
    }
}

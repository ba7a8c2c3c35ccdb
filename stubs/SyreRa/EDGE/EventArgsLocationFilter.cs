// Stand-in for the host's location filter event arguments.
using System;
namespace SyreRa.EDGE
{
    public class EventArgsLocationFilter : EventArgs
    {
    }
}

// Stand-in for the host's event data of a format event.
using System;
namespace SyreRa.EDGE
{
    public class EventArgsFormat : EventArgs
    {
        public EventArgsFormat(Format format) { Format = format; }
        public Format Format { get; private set; }
    }
}

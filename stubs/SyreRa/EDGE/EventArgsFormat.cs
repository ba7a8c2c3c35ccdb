// Stand-in for the host's format event arguments: the format opened.
namespace SyreRa.EDGE
{
    public class EventArgsFormat : System.EventArgs
    {
        public EventArgsFormat(Format format) { Format = format; }
        public Format Format { get; private set; }
    }
}

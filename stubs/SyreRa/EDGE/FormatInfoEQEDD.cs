// Stand-in for the host's format information of EDD formats (base of the format's FormatInfo): the
// keys of the location table.
namespace SyreRa.EDGE
{
    public class FormatInfoEQEDD
    {
        public Format Format { get; set; }
        public virtual string GetLocationTableKey() { return "Location_v1"; }
    }
}

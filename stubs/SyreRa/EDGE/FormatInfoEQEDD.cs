// Stand-in for the host's format info of EQuIS-EDD formats (the base of a format's FormatInfo).
namespace SyreRa.EDGE
{
    public class FormatInfoEQEDD
    {
        public Format Format { get; set; }
        public virtual string GetLocationTableKey() { return "Location_v1"; }
        public virtual string GetLocationColKey() { return "sys_loc_code"; }
    }
}

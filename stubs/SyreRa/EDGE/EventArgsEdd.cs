// Stand-in for the host's EDD event arguments: the EDD and reference values of the format.
namespace SyreRa.EDGE
{
    public class EventArgsEdd : System.EventArgs
    {
        public EventArgsEdd(SyreRa.EDP.EddFormatDefinition edd, SyreRa.EDP.EddPackage rvf) { Edd = edd; Rvf = rvf; }
        public SyreRa.EDP.EddFormatDefinition Edd { get; private set; }
        public SyreRa.EDP.EddPackage Rvf { get; private set; }
    }
}

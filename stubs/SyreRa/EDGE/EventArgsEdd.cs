// Stand-in for the host's EDD event arguments: the EDD and the format's reference values.
using System;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class EventArgsEdd : EventArgs
    {
        public EventArgsEdd() { }
        public EventArgsEdd(EddFormatDefinition edd, EddPackage rvf) { Edd = edd; Rvf = rvf; }
        public EddFormatDefinition Edd { get; set; }
        public EddPackage Rvf { get; set; }
    }
}

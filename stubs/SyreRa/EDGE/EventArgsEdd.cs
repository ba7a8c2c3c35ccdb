// Stand-in for the host's event data of an EDD event: the EDD and the reference values.
using System;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class EventArgsEdd : EventArgs
    {
        public EventArgsEdd(EddFormatDefinition edd, EddPackage rvf) { Edd = edd; Rvf = rvf; }
        public EddFormatDefinition Edd { get; private set; }
        public EddPackage Rvf { get; private set; }
    }
}

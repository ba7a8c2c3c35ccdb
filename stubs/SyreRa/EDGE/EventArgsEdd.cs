// Stand-in for the host's EDD event arguments: the EDD (format definition) and its package.
using System;
using SyreRa.EDP;

namespace SyreRa.EDGE
{
    public class EventArgsEdd : EventArgs
    {
        public EddFormatDefinition Edd { get; set; }
        public EddPackage Rvf { get; set; }
    }
}

// Stand-in for the host's event data of a location filter change: the locations kept.
using System;
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public class EventArgsLocationFilter : EventArgs
    {
        public EventArgsLocationFilter(List<DataRow> filteredLocations) { FilteredLocations = filteredLocations; }
        public List<DataRow> FilteredLocations { get; private set; }
    }
}

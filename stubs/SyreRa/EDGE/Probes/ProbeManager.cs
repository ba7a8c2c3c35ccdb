// Stand-in for the host's probe manager: probe vendors are the folders under Probes (beside the
// program), their models the files in each folder.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SyreRa.EDGE.Probes
{
    public class ProbeManager
    {
        public static string ProbesFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Probes");

        public static IEnumerable<ProbeVendor> GetProbeGroups()
        {
            if (!Directory.Exists(ProbesFolder)) return Enumerable.Empty<ProbeVendor>();
            return Directory.GetDirectories(ProbesFolder).OrderBy(d => d)
                .Select(d => new ProbeVendor { groupName = Path.GetFileName(d), groupPath = d }).ToList();
        }
    }
}

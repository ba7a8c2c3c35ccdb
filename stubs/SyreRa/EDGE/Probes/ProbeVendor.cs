// Stand-in for the host's probe vendor (group): a folder of probe model files.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SyreRa.EDGE.Probes
{
    public class ProbeVendor
    {
        public string groupName;
        public string groupPath;

        public IEnumerable<ProbeModel> GetModels(string path)
        {
            return Directory.GetFiles(path).OrderBy(f => f)
                .Select(f => new ProbeModel { modelName = Path.GetFileNameWithoutExtension(f) }).ToList();
        }
    }
}

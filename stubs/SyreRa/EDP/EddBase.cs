// Stand-in for the host's base of EDD data sets (format definition and package): a DataSet.
using System.Data;

namespace SyreRa.EDP
{
    public class EddBase : DataSet { }
}

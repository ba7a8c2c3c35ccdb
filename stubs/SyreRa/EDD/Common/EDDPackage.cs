// Stand-in for the host's EDD package base: the data set of reference values and database tables.
using System.Data;

namespace SyreRa.EDD.Common
{
    public class EDDPackage : DataSet { }
}

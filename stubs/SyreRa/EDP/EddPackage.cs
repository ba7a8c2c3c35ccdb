// Stand-in for the host's reference-value package (RVF): a DataSet of reference tables.
using System.Data;
namespace SyreRa.EDP
{
    public class EddPackage : DataSet
    {
    }
}

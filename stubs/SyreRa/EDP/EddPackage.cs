// Stand-in for the host's reference value package (.rvf): a DataSet of reference tables.
namespace SyreRa.EDP
{
    public class EddPackage : System.Data.DataSet { }
}

// Stand-in for the host's form that saves snapshots of its records.
using System.Data;
namespace SyreRa.EDGE
{
    public interface IFormSnapshot
    {
        string GetRecordFileName(DataRow recordRow);
    }
}

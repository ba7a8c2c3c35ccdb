// Stand-in for the host's chain-of-custody constants.
namespace SyreRa.EDGE.Extra.COC
{
    public static class COC
    {
        public const string COLUMN_Lab = "lab_code";
    }
}

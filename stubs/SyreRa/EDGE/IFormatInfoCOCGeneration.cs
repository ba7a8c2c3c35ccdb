// Stand-in for the host's format-info part generating chain-of-custody ids.
namespace SyreRa.EDGE
{
    public interface IFormatInfoCOCGeneration
    {
        string GenerateCOCId(string sysLocCode, string lab, string sampler);
        string GenerateCOCId();
    }
}

// Stand-in for the host's marker of a format info that takes probe data.
namespace SyreRa.EDGE
{
    public interface IFormatInfoSensorDataReceiver
    {
    }
}

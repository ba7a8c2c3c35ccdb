// Stand-in for the host's tab form with a data status (told when a format opens).
namespace SyreRa.EDGE.Forms
{
    public interface ITabFormDataStatus : IFormatHandlers
    {
    }
}

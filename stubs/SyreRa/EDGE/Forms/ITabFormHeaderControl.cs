// Stand-in for the host's header control of a tab form (shows an EDD row).
using System.Data;
namespace SyreRa.EDGE.Forms
{
    public interface ITabFormHeaderControl
    {
        void UpdateControl(DataRow eddRow, Format format);
    }
}

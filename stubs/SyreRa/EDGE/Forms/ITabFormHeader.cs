// Stand-in for the host's tab form that shows a header control.
namespace SyreRa.EDGE.Forms
{
    public interface ITabFormHeader
    {
        void SetHeaderControl(ITabFormHeaderControl headerControl);
    }
}

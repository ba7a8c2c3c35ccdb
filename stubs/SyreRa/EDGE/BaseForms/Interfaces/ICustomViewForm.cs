// Stand-in for the host's view ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomViewForm : ICustomForm
    {
        void Print();
    }
}

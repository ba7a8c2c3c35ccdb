// Stand-in for the host's edit ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomEditForm : ICustomForm
    {

    }
}

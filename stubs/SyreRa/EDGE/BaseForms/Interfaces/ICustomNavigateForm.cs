// Stand-in for the host's navigation ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomNavigateForm : ICustomForm
    {
        bool SelectLocation();
    }
}

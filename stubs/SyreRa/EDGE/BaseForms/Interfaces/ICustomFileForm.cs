// Stand-in for the host's file ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomFileForm : ICustomForm
    {
        bool LoadEDD();
        bool SaveEDD();
    }
}

// Stand-in for the host's attachment ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomAttachmentsForm : ICustomForm
    {
        string currentTask();
        string currentLocation();
        string currentDate();
    }
}

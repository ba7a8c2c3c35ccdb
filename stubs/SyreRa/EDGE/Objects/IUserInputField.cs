// Stand-in for the host's user input field (an input bound to EDD data).
namespace SyreRa.EDGE.Objects
{
    public interface IUserInputField
    {
    }
}

// Stand-in for the host's user input field (an input bound to EDD data).
using System.Windows.Forms;
namespace SyreRa.EDGE.Objects
{
    public interface IUserInputField
    {
        Control Control { get; }
        string Caption { get; }
    }
}

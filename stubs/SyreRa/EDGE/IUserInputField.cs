// Stand-in for the host's touch input field.
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public interface IUserInputField
    {
        Control Control { get; }
        string Caption { get; }
    }
}

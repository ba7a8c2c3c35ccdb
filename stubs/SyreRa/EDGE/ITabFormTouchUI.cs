// Stand-in for the host's tab form for the touch interface: its input fields.
using System.Collections.Generic;
using SyreRa.EDGE.Objects;
namespace SyreRa.EDGE
{
    public interface ITabFormTouchUI : Forms.ITabForm, Forms.ITabFormTables
    {
        List<IUserInputField> GetUserInputFields();
    }
}

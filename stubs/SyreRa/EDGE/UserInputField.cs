// Stand-in for the host's touch input field over a control.
using System;
using System.Collections.Generic;
using SyreRa.EDGE.Objects;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class UserInputField : IUserInputField
    {
        public UserInputField(Control control, string caption) { Control = control; Caption = caption; }
        public Control Control { get; private set; }
        public string Caption { get; private set; }
        public event EventHandler UserInputFocus;
        public void RaiseEvent_UserInputFocus(object sender, object field) { Control.Focus(); UserInputFocus?.Invoke(sender, EventArgs.Empty); }
        public static void CreateUserInputFields(List<IUserInputField> list, Control control, string caption) { list.Add(new UserInputField(control, caption)); }
        public static UserInputField GetUserInputFieldFor(List<IUserInputField> list, object sender) { return list.OfType<UserInputField>().FirstOrDefault(f => f.Control == sender); }
    }
}

// Stand-in for the host's touch input panel: the current form and its input fields.
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public static class TouchUI
    {
        public static string CurrentFormKey { get; set; }
        public static Form Form { get; private set; }
        public static void PopulateFormFields(Form form) { Form = form; }
    }
}

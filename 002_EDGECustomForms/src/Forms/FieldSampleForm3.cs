/*
 * FieldSampleForm subclass that only sets its own form name and designer settings.
 */
namespace EDGE.CustomForms.Forms
{
    public partial class FieldSampleForm3 : FieldSampleForm
    {
        public FieldSampleForm3()
        {
            this.Name = "FieldSampleForm3";
            InitializeComponent();
        }
    }
}

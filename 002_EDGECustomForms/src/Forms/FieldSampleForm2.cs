/*
 * FieldSampleForm subclass that only sets its own form name and designer settings.
 */
namespace EDGE.CustomForms.Forms
{
    public partial class FieldSampleForm2 : FieldSampleForm
    {
        public FieldSampleForm2()
        {
            this.Name = "FieldSampleForm2";
            InitializeComponent();
        }
    }
}

// Stand-in for the Infragistics button: a WinForms Button.
using System.Drawing;
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraButton : Button
    {
        private Infragistics.Win.Appearance _appearance;
        public new Infragistics.Win.Appearance Appearance
        {
            get { return _appearance ?? (_appearance = new Infragistics.Win.Appearance()); }
            set { _appearance = value; if (value != null && value.Image is Image) Image = (Image)value.Image; }
        }
        public UIElementButtonStyle ButtonStyle { get; set; }
        /// <summary>
        /// Ignored here; Infragistics draws the button image at this size.
        /// </summary>
        public Size ImageSize { get; set; }
    }
}

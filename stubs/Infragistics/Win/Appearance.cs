// Stand-in for the Infragistics appearance (colours, image, font of a control, tool or grid cell; a cell's colours are its cell style's).
using System.Drawing;
using System.Windows.Forms;
namespace Infragistics.Win
{
    public class Appearance
    {
        /// <summary>
        /// Only ForeColor and BackColor reach the wrapped cell style; the other settings are just
        /// stored and paint nothing here, unlike Infragistics, which renders them.
        /// </summary>
        private readonly DataGridViewCellStyle _style;
        public Appearance() : this(new DataGridViewCellStyle()) { }
        public Appearance(DataGridViewCellStyle style) { _style = style; }
        public Color ForeColor { get { return _style.ForeColor; } set { _style.ForeColor = value; } }
        public Color BackColor { get { return _style.BackColor; } set { _style.BackColor = value; } }
        public Color BackColor2 { get; set; }
        public Color BorderColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public object Image { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public string TextHAlignAsString { get; set; }
        public string TextVAlignAsString { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public Alpha ThemedElementAlpha { get; set; }
        public FontData FontData { get; } = new FontData();
    }
}

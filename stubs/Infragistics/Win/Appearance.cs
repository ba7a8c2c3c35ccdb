// Stand-in for the Infragistics appearance: colours, font and image a control element is drawn with.
using System.Drawing;
namespace Infragistics.Win
{
    public class Appearance
    {
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public Color BorderColor { get; set; }
        public Color ForeColor { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public string TextHAlignAsString { get; set; }
        public object Image { get; set; }
        public FontData FontData { get; } = new FontData();
        public void Reset() { BackColor = ForeColor = Color.Empty; }
    }
}

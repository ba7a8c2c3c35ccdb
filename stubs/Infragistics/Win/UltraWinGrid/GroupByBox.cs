// Stand-in for the Infragistics grid's group-by box settings.
using Infragistics.Win;
namespace Infragistics.Win.UltraWinGrid
{
    public class GroupByBox
    {
        public Appearance Appearance { get; set; }
        public Appearance BandLabelAppearance { get; set; }
        public Appearance PromptAppearance { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
    }
}

// Stand-in for the Infragistics grid group-by box settings.
namespace Infragistics.Win.UltraWinGrid
{
    public class GroupByBox
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance BandLabelAppearance { get; set; } = new Appearance();
        public Appearance PromptAppearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        /// <summary>
        /// No effect here; Infragistics hides the box.
        /// </summary>
        public bool Hidden { get; set; }
    }
}

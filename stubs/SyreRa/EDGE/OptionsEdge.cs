// Stand-in for the host's EDGE options.
using System.Drawing.Imaging;
namespace SyreRa.EDGE
{
    public class OptionsEdge
    {
        private static readonly OptionsEdge _instance = new OptionsEdge();
        public static OptionsEdge GetInstance() { return _instance; }
        public bool Trigger_Task_Code_Generator { get; set; }
        public bool EddTaskCodeRequired { get; set; }
        public bool ErrorIfSPM { get; set; }
        public bool EnableGeoWizard { get; set; }
        public ImageFormat EdpDefaultImageType { get; set; } = ImageFormat.Png;
    }
}

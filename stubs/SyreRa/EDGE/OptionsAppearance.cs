// Stand-in for the host's appearance options.
namespace SyreRa.EDGE
{
    public class OptionsAppearance
    {
        private static readonly OptionsAppearance _instance = new OptionsAppearance();
        public static OptionsAppearance GetInstance() { return _instance; }
        public bool TouchUI { get; set; }
    }
}

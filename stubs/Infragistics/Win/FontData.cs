// Stand-in for the Infragistics font settings of an appearance.
namespace Infragistics.Win
{
    public class FontData
    {
        public string BoldAsString { get; set; }
        public DefaultableBoolean Bold { get; set; }
        public float SizeInPoints { get; set; }
    }
}

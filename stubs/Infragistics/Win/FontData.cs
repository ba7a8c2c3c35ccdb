// Stand-in for the Infragistics font settings of an appearance.
namespace Infragistics.Win
{
    public class FontData
    {
        public float SizeInPoints { get; set; }
        public DefaultableBoolean Bold { get; set; }
        public string BoldAsString { get { return Bold.ToString(); } set { Bold = (DefaultableBoolean)System.Enum.Parse(typeof(DefaultableBoolean), value); } }
    }
}

// Stand-in for the host's captions a format may rename.
namespace SyreRa.EDGE.FormatConfig
{
    public enum CustomCaption { Location, Task, FieldSample }
}

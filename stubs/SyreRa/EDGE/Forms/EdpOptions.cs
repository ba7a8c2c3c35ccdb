// Stand-in for the host's EDP options: the general options (comment indicators of EDD rows).
namespace SyreRa.EDGE.Forms
{
    public class EdpOptions
    {
        public class General { public string[] CommentIndicator { get; set; } = { "#" }; }
        public General GeneralOptions { get; } = new General();
    }
}

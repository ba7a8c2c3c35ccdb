// Stand-in for the host's memory stream with a file name and the row it belongs to.
using System.Data;
using System.IO;
namespace SyreRa.EDGE.Extra.Helpers
{
    public class TagMemoryStream : MemoryStream
    {
        public string FileName { get; set; }
        public DataRow formRow { get; set; }
    }
}

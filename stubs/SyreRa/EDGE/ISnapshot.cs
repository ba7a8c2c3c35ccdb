// Stand-in for the host's snapshot source: a tab that renders images of a location's data.
using System.Collections.Generic;
using System.Data;
using System.Drawing;
namespace SyreRa.EDGE
{
    public interface ISnapshot
    {
        List<Image> GetImagesToPrint(DataRow locationRow);
    }
}

// Stand-in for the host's print helpers: control images and print streams.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;
using SyreRa.EDGE.Extra.Helpers;
namespace SyreRa.EDGE.Extra.Controls
{
    public class EDGEPrintDocument : PrintDocument
    {
        public enum HorazontalPresentation { Center, FitToPage, PageFit }
        public enum VerticalPresentation { Top, MultiplePages, PageFit }
        public static Image ReturnImage(Control control)
        {
            var bmp = new Bitmap(Math.Max(1, control.Width), Math.Max(1, control.Height));
            control.DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
            return bmp;
        }
        /// <summary>The image of the document's control, as a stream in the given image format.</summary>
        public static TagMemoryStream GenerateStream(ucEDGEPrintDocument doc, ImageFormat imageType, string fileName)
        {
            var s = new TagMemoryStream { FileName = fileName };
            using (var img = ReturnImage(doc.Control)) img.Save(s, imageType);
            s.Position = 0;
            return s;
        }
    }
}

// Stand-in for the host's print document of a control: prints an image of the control, centred or fitted to the page width, on one or more pages.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
namespace SyreRa.EDGE.Extra.Controls
{
    public class EDGEPrintDocument : PrintDocument
    {
        public enum HorazontalPresentation { Center, FitToPage, PageFit }
        public enum VerticalPresentation { Top, MultiplePages, PageFit }

        private Image _image;
        private int _offset;

        public Control Control { get; set; }
        public HorazontalPresentation HorazontalPresentationValue { get; set; }
        public VerticalPresentation VerticalPresentationValue { get; set; }
        public bool IgnorePanels { get; set; }
        public bool PageBreakOnControl { get; set; }

        public static Image ReturnImage(Control control)
        {
            var image = new Bitmap(Math.Max(1, control.Width), Math.Max(1, control.Height));
            using (var g = Graphics.FromImage(image)) Draw(control, g);
            return image;
        }

        /// <summary>Draws the control, then its shown children over it (Mono's DrawToBitmap draws the control alone).</summary>
        private static void Draw(Control control, Graphics g)
        {
            using (var part = new Bitmap(Math.Max(1, control.Width), Math.Max(1, control.Height)))
            {
                control.DrawToBitmap(part, new Rectangle(Point.Empty, part.Size));
                g.DrawImage(part, 0, 0);
            }
            for (int i = control.Controls.Count - 1; i >= 0; i--)
            {
                Control child = control.Controls[i];
                if (!child.Visible) continue;
                var state = g.Save();
                g.TranslateTransform(child.Left, child.Top);
                g.IntersectClip(new Rectangle(0, 0, child.Width, child.Height));
                Draw(child, g);
                g.Restore(state);
            }
        }

        /// <summary>The image of the document's control, as a stream in the given image format.</summary>
        public static SyreRa.EDGE.Extra.Helpers.TagMemoryStream GenerateStream(ucEDGEPrintDocument doc, System.Drawing.Imaging.ImageFormat imageType, string fileName)
        {
            var s = new SyreRa.EDGE.Extra.Helpers.TagMemoryStream { FileName = fileName };
            using (var img = ReturnImage(doc.Control)) img.Save(s, imageType);
            s.Position = 0;
            return s;
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            _image = Control == null ? null : ReturnImage(Control);
            _offset = 0;
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            if (_image == null) return;
            var page = e.MarginBounds;
            float scale = HorazontalPresentationValue == HorazontalPresentation.FitToPage || _image.Width > page.Width ? (float)page.Width / _image.Width : 1f;
            int width = (int)(_image.Width * scale), sourceHeight = Math.Min(_image.Height - _offset, (int)(page.Height / scale));
            int x = page.Left + (page.Width - width) / 2;
            e.Graphics.DrawImage(_image, new Rectangle(x, page.Top, width, (int)(sourceHeight * scale)), new Rectangle(0, _offset, _image.Width, sourceHeight), GraphicsUnit.Pixel);
            _offset += sourceHeight;
            e.HasMorePages = VerticalPresentationValue == VerticalPresentation.MultiplePages && _offset < _image.Height;
        }
    }
}

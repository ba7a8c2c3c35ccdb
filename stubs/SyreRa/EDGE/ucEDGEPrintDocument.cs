// Stand-in for the host's print document of a control: prints an image of the control (fitted to the page for PageFit).
using System;
using System.Drawing.Printing;
using System.Windows.Forms;
using SyreRa.EDGE.Extra.Controls;
namespace SyreRa.EDGE
{
    public class ucEDGEPrintDocument : PrintDocument
    {
        public Control Control { get; set; }
        public EDGEPrintDocument.HorazontalPresentation HorazontalPresentationValue { get; set; }
        public EDGEPrintDocument.VerticalPresentation VerticalPresentationValue { get; set; }
        public bool IgnorePanels { get; set; }
        public bool PageBreakOnControl { get; set; }
        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            if (Control == null) return;
            using (var bmp = EDGEPrintDocument.ReturnImage(Control))
            {
                // fitted to the page (PageFit), else as large as it is
                var m = e.MarginBounds;
                float fit = HorazontalPresentationValue == EDGEPrintDocument.HorazontalPresentation.PageFit || VerticalPresentationValue == EDGEPrintDocument.VerticalPresentation.PageFit ? Math.Min(1f, Math.Min((float)m.Width / bmp.Width, (float)m.Height / bmp.Height)) : 1f;
                e.Graphics.DrawImage(bmp, m.X, m.Y, bmp.Width * fit, bmp.Height * fit);
            }
        }
    }
}

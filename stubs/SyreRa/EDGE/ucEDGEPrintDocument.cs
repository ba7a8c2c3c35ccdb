// Stand-in for the host's print document of a control: prints an image of the control.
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
            using (var bmp = EDGEPrintDocument.ReturnImage(Control)) e.Graphics.DrawImage(bmp, e.MarginBounds.Location);
        }
    }
}

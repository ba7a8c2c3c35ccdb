// Stand-in for the Infragistics print preview dialog: a window showing the document's pages, each drawn on a page image
// (Letter at 100 dpi, 1 inch margins) by the document's own handlers as PrintDocument.Print calls them; Mono's
// printing (and its preview dialog) needs an installed printer.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
namespace Infragistics.Win.Printing
{
    public class UltraPrintPreviewDialog : Form
    {
        private readonly FlowLayoutPanel _view = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false };
        public UltraPrintPreviewDialog()
        {
            Text = "Print preview"; Size = new Size(900, 700); Controls.Add(_view);
            KeyPreview = true; KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) Close(); };
        }
        public UltraPrintPreviewDialog(IContainer container) : this() { if (container != null) container.Add(this); }
        public PrintDocument Document { get; set; }
        public List<Image> Pages { get; } = new List<Image>();

        public new DialogResult ShowDialog()
        {
            Pages.Clear();
            _view.Controls.Clear();
            if (Document != null)
            {
                Call("OnBeginPrint", new PrintEventArgs());
                PrintPageEventArgs page;
                do
                {
                    // Page size and margins are fixed here whatever the document's page settings
                    // say, unlike Infragistics, which lays pages out by those settings.
                    var image = new Bitmap(850, 1100);
                    using (var g = Graphics.FromImage(image))
                    {
                        g.Clear(Color.White);
                        // QueryPageSettings is not raised before each page here, as
                        // PrintDocument.Print would do.
                        Call("OnPrintPage", page = new PrintPageEventArgs(g, new Rectangle(100, 100, 650, 900), new Rectangle(0, 0, 850, 1100), Document.DefaultPageSettings));
                    }
                    Pages.Add(image);
                    _view.Controls.Add(new PictureBox { Image = image, Size = image.Size, BorderStyle = BorderStyle.FixedSingle });
                } while (page.HasMorePages && !page.Cancel);
                Call("OnEndPrint", new PrintEventArgs());
            }
            return base.ShowDialog();
        }

        private void Call(string handler, EventArgs e)
        {
            typeof(PrintDocument).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Document, new object[] { e });
        }
    }
}

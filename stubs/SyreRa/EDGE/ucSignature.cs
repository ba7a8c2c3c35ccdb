// Stand-in for the host's signature pad: drawn with the mouse, saved as a PNG per row in the save folder.
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class ucSignature : UserControl
    {
        private readonly PictureBox _pad = new PictureBox { Dock = DockStyle.Fill, BackColor = Color.White, BorderStyle = BorderStyle.FixedSingle };
        private readonly FlowLayoutPanel _buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 30 };
        private Bitmap _image;
        private Point? _last;

        public ucSignature()
        {
            var clear = new Button { Text = "Clear" };
            clear.Click += (s, e) => { NewImage(); Save(); };
            _buttons.Controls.Add(clear);
            Controls.Add(_pad);
            Controls.Add(_buttons);
            _pad.MouseDown += (s, e) => _last = e.Location;
            _pad.MouseUp += (s, e) => { _last = null; Save(); };
            _pad.MouseMove += (s, e) =>
            {
                if (_last == null || _image == null) return;
                using (var g = Graphics.FromImage(_image)) g.DrawLine(Pens.Black, _last.Value, e.Location);
                _last = e.Location;
                _pad.Invalidate();
            };
        }

        public DataRow DataRow { get; set; }
        public Format EDGEFormat { get; set; }
        public string SaveFolder { get; set; }
        public string SignatureName { get; set; }
        public string TabName { get; set; }
        public bool ShowControlPanel { get { return _buttons.Visible; } set { _buttons.Visible = value; } }

        public void HideButtons(bool hide) { _buttons.Visible = !hide; }

        private string FileName
        {
            get
            {
                if (SaveFolder == null || DataRow == null || DataRow.RowState == DataRowState.Deleted) return null;
                string key = string.Concat((SignatureName + "_" + DataRow[0]).Split(Path.GetInvalidFileNameChars()));
                return Path.Combine(SaveFolder, key + ".png");
            }
        }

        private void NewImage()
        {
            _image = new Bitmap(Math.Max(1, _pad.Width), Math.Max(1, _pad.Height));
            using (var g = Graphics.FromImage(_image)) g.Clear(Color.White);
            _pad.Image = _image;
        }

        /// <summary>Shows the saved signature of the row, else a blank pad.</summary>
        public void RefreshSig()
        {
            NewImage();
            string file = FileName;
            if (file != null && File.Exists(file))
                using (var saved = Image.FromFile(file)) using (var g = Graphics.FromImage(_image)) g.DrawImage(saved, 0, 0);
        }

        private void Save()
        {
            string file = FileName;
            if (file != null && _image != null) _image.Save(file, System.Drawing.Imaging.ImageFormat.Png);
        }
    }
}

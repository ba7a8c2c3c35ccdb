// Stand-in for the Infragistics appearance: the colours of a cell, applied to its grid cell style.
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public class Appearance
    {
        private readonly DataGridViewCellStyle _style;
        public Appearance(DataGridViewCellStyle style) { _style = style; }
        public Color ForeColor { get { return _style.ForeColor; } set { _style.ForeColor = value; } }
        public Color BackColor { get { return _style.BackColor; } set { _style.BackColor = value; } }
    }
}

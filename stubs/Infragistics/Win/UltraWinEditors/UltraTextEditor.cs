// Stand-in for the Infragistics text editor: a WinForms TextBox whose ValueChanged follows its text.
using System;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : System.Windows.Forms.TextBox
    {
        public event EventHandler ValueChanged;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); ValueChanged?.Invoke(this, e); }
    }
}

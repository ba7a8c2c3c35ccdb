// Stand-in for the Infragistics text editor: a WinForms TextBox whose ValueChanged follows its text.
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinEditors
{
    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public event EventHandler ValueChanged;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); ValueChanged?.Invoke(this, e); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

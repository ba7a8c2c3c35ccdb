// Stand-in for the Infragistics grid combo: a WinForms ComboBox over a data source.
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraCombo : ComboBox, ISupportInitialize
    {
        public UltraCombo() { DisplayLayout = new UltraGridLayout(null); }
        public UltraGridLayout DisplayLayout { get; private set; }
        public object Value { get { return SelectedValue ?? (object)Text; } set { if (value == null) SelectedIndex = -1; else SelectedValue = value; } }
        public event InitializeLayoutEventHandler InitializeLayout;
        protected override void OnDataSourceChanged(EventArgs e) { base.OnDataSourceChanged(e); InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout)); }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

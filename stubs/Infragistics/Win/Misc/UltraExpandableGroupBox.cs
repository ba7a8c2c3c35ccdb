// Stand-in for the Infragistics expandable group box: a WinForms GroupBox holding one panel (its own, or the one added to it).
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraExpandableGroupBox : GroupBox, ISupportInitialize
    {
        public UltraExpandableGroupBox()
        {
            Panel = new UltraExpandableGroupBoxPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel);
        }

        public UltraExpandableGroupBoxPanel Panel { get; private set; }
        /// <summary>
        /// Only the current Size here, which never collapses; Infragistics keeps it as the
        /// expanded-state size.
        /// </summary>
        public Size ExpandedSize { get { return Size; } set { Size = value; } }
        public Infragistics.Win.Appearance Appearance { get; set; }
        public Infragistics.Win.Appearance HeaderAppearance { get; set; }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            var panel = e.Control as UltraExpandableGroupBoxPanel;
            if (panel != null && panel != Panel && Panel != null)
            {
                var old = Panel;
                Panel = panel;
                Controls.Remove(old);
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

// Stand-in for the Infragistics option set: a WinForms panel of radio buttons, one per item.
using System;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public class UltraOptionSet : FlowLayoutPanel
    {
        public event EventHandler ValueChanged;
        public ValueListItemsCollection Items { get; } = new ValueListItemsCollection();

        public ValueListItem CheckedItem
        {
            get { return Buttons().Where(b => b.Checked).Select(b => (ValueListItem)b.Tag).FirstOrDefault(); }
            set { foreach (RadioButton b in Buttons()) b.Checked = b.Tag == value; }
        }

        protected override void OnCreateControl() { Buttons(); base.OnCreateControl(); }

        /// <summary>One radio button per item (made again when the items changed).</summary>
        private RadioButton[] Buttons()
        {
            // Buttons follow Items only when this runs, on control creation or a CheckedItem
            // access; Infragistics shows item changes at once.
            if (Controls.Count != Items.Count || Items.Where((item, i) => Controls[i].Tag != item).Any())
            {
                Controls.Clear();
                foreach (var item in Items)
                {
                    var b = new RadioButton { Text = item.DisplayText, Tag = item, AutoSize = true };
                    b.CheckedChanged += (s, e) => { if (((RadioButton)s).Checked) ValueChanged?.Invoke(this, e); };
                    Controls.Add(b);
                }
            }
            return Controls.Cast<RadioButton>().ToArray();
        }
    }
}

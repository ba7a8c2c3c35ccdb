// Stand-in for the Infragistics list view: a WinForms ListView (one column) of UltraListViewItem.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinListView
{
    public delegate void ItemSelectionChangedEventHandler(object sender, ItemSelectionChangedEventArgs e);

    public class UltraListView : ListView
    {
        public UltraListView()
        {
            View = View.Details; FullRowSelect = true; MultiSelect = false; HideSelection = false;
            // Only each item's value shows, in this one column; the sub-item values given to
            // UltraListViewItem are dropped, where Infragistics shows them in further columns of
            // the details view.
            Columns.Add("Value", 300);
            Items = new ItemsCollection(base.Items);
            SelectedItems = new SelectedCollection(this);
        }
        public new ItemsCollection Items { get; private set; }
        public new SelectedCollection SelectedItems { get; private set; }
        public DetailsSettings ViewSettingsDetails { get; } = new DetailsSettings();
        public new event ItemSelectionChangedEventHandler ItemSelectionChanged;

        protected override void OnSelectedIndexChanged(System.EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            ItemSelectionChanged?.Invoke(this, new ItemSelectionChangedEventArgs(SelectedItems));
        }

        /// <summary>
        /// ImageSize is only stored here; in Infragistics it sets the size of item images in the
        /// details view.
        /// </summary>
        public class DetailsSettings { public Size ImageSize { get; set; } }

        public class ItemsCollection : IEnumerable<UltraListViewItem>
        {
            private readonly ListViewItemCollection _items;
            public ItemsCollection(ListViewItemCollection items) { _items = items; }
            public int Count { get { return _items.Count; } }
            public UltraListViewItem this[int i] { get { return (UltraListViewItem)_items[i]; } }
            public void Clear() { _items.Clear(); }
            public void Add(UltraListViewItem item) { _items.Add(item); }
            public void Remove(UltraListViewItem item) { _items.Remove(item); }
            public void Insert(int index, UltraListViewItem item) { _items.Insert(index, item); }
            public int IndexOf(UltraListViewItem item) { return _items.IndexOf(item); }
            public IEnumerator<UltraListViewItem> GetEnumerator() { return _items.Cast<UltraListViewItem>().ToList().GetEnumerator(); }
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
        }

        public class SelectedCollection
        {
            private readonly ListView _view;
            public SelectedCollection(ListView view) { _view = view; }
            public int Count { get { return _view.SelectedItems.Count; } }
            public UltraListViewItem this[int i] { get { return (UltraListViewItem)_view.SelectedItems[i]; } }
            public void Clear() { foreach (ListViewItem item in _view.SelectedItems.Cast<ListViewItem>().ToList()) item.Selected = false; }
            public void Add(UltraListViewItem item) { item.Selected = true; }
        }
    }

    public class ItemSelectionChangedEventArgs : System.EventArgs
    {
        public ItemSelectionChangedEventArgs(UltraListView.SelectedCollection selected) { SelectedItems = selected; }
        public UltraListView.SelectedCollection SelectedItems { get; private set; }
    }
}

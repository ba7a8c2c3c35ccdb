// Stand-in for the host's grid ribbon commands of a custom form.
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomGridForm : ICustomForm
    {
        void ColumnChooser();
        void ExcelCopy();
        void ExcelPaste();
        void ExcelUndo();
        void Filter();
        void RowCopyPaste();
        void RowCopyPasteLocation();
        void SelectAll();
        void SelectInvert();
        void SelectNone();
        void RefreshAll();
        void RefreshSelected();
        void AutoFill();
    }
}

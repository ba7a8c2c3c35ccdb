// Stand-in for the host's ribbon commands common to the custom forms (view, record, attachments).
using SyreRa.EDGE.Enums;
namespace SyreRa.EDGE.BaseForms.Interfaces
{
    public interface ICustomForm
    {
        void MaxRestore();
        void ToggleView(DataDisplayMode DisplayMode);
        void PrintConfig();
        bool AddRecord();
        bool DelRecord();
        void AttachFile();
        void AttachVoice();
        void AttachSketch();
        void AttachPhoto();
    }
}

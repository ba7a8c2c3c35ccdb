// Stand-in for the host's tab form exporting its rows to the lite export.
namespace SyreRa.EDGE.Forms
{
    public interface ITabExporterLite : ITabFormTables, SyreRa.EDGE.Data.IProxyTable
    {
        void EnableExportToLite(LiteManager liteManager, bool enableFlag);
        void Handler_LiteToolbar_AddItemsToExport(object sender);
    }
}

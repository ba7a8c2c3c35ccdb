// Stand-in for the host's format-info part naming the geology tables and columns.
using System.Data;
namespace SyreRa.EDGE
{
    public interface IFormatInfoGeo
    {
        string GetTableGeoGroundwater();
        string GetTableGeoSample();
        string GetTableGeoSampleSpecimen();
        string GetTableGeoLithology();
        string GetTableGeoLithologyComponent();
        string GetColumnGeoClassification(string tableName);
        string GetColumnGeoDepth(string tableName);
        string GetColumnGeoLithologyMaterial(string tableName);
        string GetColumnGeoParentSampleNumber(string tableName);
        string GetColumnGeoSampleNumber(string tableName);
        DataRow[] GetSampleSpecimens(ref DataRow sampleRow);
    }
}

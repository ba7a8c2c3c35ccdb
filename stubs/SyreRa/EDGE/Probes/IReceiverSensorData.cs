// Stand-in for the host's receiver of probe (sensor) data.
using System.Collections.Generic;
using System.Data;
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.EDGE.Probes
{
    public interface IReceiverSensorData
    {
        bool IsValidToReceiveSensorData(ref string notReadyReasonMessage);
        void DisplayData(ref UltraGrid ultraGrid, bool displayFlag);
        void MergeData(ref DataRow rowEdd, string eddColumnName, object value);
        void ReceiveSensorData(ref SensorData sd);
        void ReceiveSensorDataEntry(ref List<SensorDataEntry> sde);
    }
}

// Stand-in for the host's interface of a tab that takes sensor data.
namespace SyreRa.EDGE.Probes
{
    public interface IReceiverSensorData
    {
        void ReceiveSensorData(SensorData data);
    }
}

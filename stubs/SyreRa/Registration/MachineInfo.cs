// Stand-in for the host's machine identity: the computer's name.
namespace SyreRa.Registration
{
    public static class MachineInfo
    {
        public static string ComputerId() { return System.Environment.MachineName; }
    }
}

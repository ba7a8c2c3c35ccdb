// Stand-in for the host's logger factory (log4net).
namespace SyreRa.Common
{
    public static class log4net
    {
        public static global::log4net.ILog GetLogger(System.Type type) { return global::log4net.LogManager.GetLogger(type); }
    }
}

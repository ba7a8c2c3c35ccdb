// Stand-in for the host's logging entry point: loggers of the real log4net, configured once from the
// program's .config file when it holds a <log4net> section (example/App.config: a file in the local working folder).
namespace SyreRa.Common
{
    public static class log4net
    {
        static log4net()
        {
            var section = System.Configuration.ConfigurationManager.GetSection("log4net") as System.Xml.XmlElement;
            if (section != null) global::log4net.Config.XmlConfigurator.Configure(section);
        }

        public static global::log4net.ILog GetLogger(System.Type type) { return global::log4net.LogManager.GetLogger(type); }
    }
}

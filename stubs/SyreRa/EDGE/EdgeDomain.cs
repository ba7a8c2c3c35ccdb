// Stand-in for the host program's process: the host runs as "EDGE" (the name of its AppDomain, which
// the format's handler reads to take its EDGE path). Runs a start method in an AppDomain named "EDGE"
// and returns its result.
using System;

namespace SyreRa.EDGE
{
    public static class EdgeDomain
    {
        public static string Run(Func<string, string> start, string arg)
        {
            if (AppDomain.CurrentDomain.FriendlyName.StartsWith("EDGE")) return start(arg);
            AppDomain domain = AppDomain.CreateDomain("EDGE", null, AppDomain.CurrentDomain.SetupInformation);
            try { return ((Runner)domain.CreateInstanceAndUnwrap(typeof(Runner).Assembly.FullName, typeof(Runner).FullName)).Run(start, arg); }
            finally { AppDomain.Unload(domain); }
        }

        public sealed class Runner : MarshalByRefObject
        {
            public string Run(Func<string, string> start, string arg) { return start(arg); }
        }
    }
}

// Stand-in for the host program's process: the host runs as "EDGE" (the name of its AppDomain, which
// the format's handler reads to take its EDGE path). Runs a start method in an AppDomain named "EDGE"
// and returns its result. A start method of the program itself (its entry assembly) runs the whole
// program there instead, its Main again with the same arguments, so that the domain has the program as
// entry assembly as the host's own domain has; the process then ends with the program's exit code.
using System;
using System.Linq;
using System.Reflection;

namespace SyreRa.EDGE
{
    public static class EdgeDomain
    {
        public static string Run(Func<string, string> start, string arg)
        {
            if (AppDomain.CurrentDomain.FriendlyName.StartsWith("EDGE")) return start(arg);
            AppDomain domain = AppDomain.CreateDomain("EDGE", null, AppDomain.CurrentDomain.SetupInformation);
            Assembly program = Assembly.GetEntryAssembly();
            if (program != null && start.Method.Module.Assembly == program) // its Main runs again in the domain, where this runs the start
                Environment.Exit(domain.ExecuteAssembly(program.Location, Environment.GetCommandLineArgs().Skip(1).ToArray()));
            try { return ((Runner)domain.CreateInstanceAndUnwrap(typeof(Runner).Assembly.FullName, typeof(Runner).FullName)).Run(start, arg); }
            finally { AppDomain.Unload(domain); }
        }

        public sealed class Runner : MarshalByRefObject
        {
            public string Run(Func<string, string> start, string arg) { return start(arg); }
        }
    }
}

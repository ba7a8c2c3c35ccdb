// Stand-in for the host's culture helper: a worker thread takes the program's culture.
using System.Globalization;
using System.Threading;
namespace SyreRa.Common
{
    public static class Resources
    {
        public static CultureInfo Culture { get; set; } = CultureInfo.CurrentCulture;
        public static void ImpersonateCulture() { Thread.CurrentThread.CurrentCulture = Culture; Thread.CurrentThread.CurrentUICulture = Culture; }
    }
}

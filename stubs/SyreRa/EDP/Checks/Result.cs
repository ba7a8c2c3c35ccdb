// Stand-in for the host's check result of a handler (created by the handler, no member used).
namespace SyreRa.EDP.Checks
{
    public class Result
    {
        public EddCustomHandler Handler { get; private set; }
        public Result(EddCustomHandler handler) { Handler = handler; }
    }
}

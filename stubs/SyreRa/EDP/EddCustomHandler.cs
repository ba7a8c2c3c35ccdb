// Stand-in for the host's base of a format's custom handler.
using SyreRa.enterprise.syrera.com;
namespace SyreRa.EDP
{
    public class EddCustomHandler
    {
        /// <summary>The client of the submit web service at the URL.</summary>
        public virtual edpSubmit CreateEDPSubmit(string url) { return new edpSubmit(url); }
    }
}

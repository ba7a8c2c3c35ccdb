// Stand-in for the host's client of the EDD submit web service (edpsubmit.asmx).
using System.Web.Services;
using System.Web.Services.Protocols;
namespace SyreRa.enterprise.syrera.com
{
    [WebServiceBinding(Name = "edpSubmitSoap", Namespace = "http://tempuri.org/")]
    public class edpSubmit : SoapHttpClientProtocol
    {
        public edpSubmit(string url) { Url = url; }
        [SoapDocumentMethod("http://tempuri.org/authenticateUser")]
        public string authenticateUser(string user, string pwd) { return (string)Invoke("authenticateUser", new object[] { user, pwd })[0]; }
        [SoapDocumentMethod("http://tempuri.org/sendBytes")]
        public void sendBytes(string sessionId, int offset, int length, byte[] data) { Invoke("sendBytes", new object[] { sessionId, offset, length, data }); }
        [SoapDocumentMethod("http://tempuri.org/sendBytesFinal")]
        public void sendBytesFinal(string sessionId, string fileName, string checksum) { Invoke("sendBytesFinal", new object[] { sessionId, fileName, checksum }); }
    }
}

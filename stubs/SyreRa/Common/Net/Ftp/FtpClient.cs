// Stand-in for the host's FTP client: uploads a stream to the URL's folder.
using System.IO;
using System.Net;
namespace SyreRa.Common.Net.Ftp
{
    public class FtpClient
    {
        private readonly string _url;
        private bool _binary = true;
        public FtpClient(string url) { _url = url.TrimEnd('/'); }
        public void setBinaryMode(bool binary) { _binary = binary; }
        public bool upload(string fileName, Stream stream)
        {
            var request = (FtpWebRequest)WebRequest.Create(_url + "/" + fileName);
            request.Method = WebRequestMethods.Ftp.UploadFile;
            request.UseBinary = _binary;
            stream.Position = 0;
            using (Stream s = request.GetRequestStream()) stream.CopyTo(s);
            using (var response = (FtpWebResponse)request.GetResponse())
                return response.StatusCode == FtpStatusCode.ClosingData || response.StatusCode == FtpStatusCode.FileActionOK;
        }
    }
}

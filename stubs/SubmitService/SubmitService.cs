// Stand-in for the host's EDD submit web service (edpsubmit.asmx): SOAP 1.1 on 127.0.0.1 for the calls of
// the edpSubmit client. authenticateUser answers a session id for its user and password (empty otherwise),
// sendBytes takes the blocks, sendBytesFinal checks their MD5 against the checksum and stores the file.
// Start: SubmitService.exe PORT FOLDER USER PASSWORD
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Threading;
using System.Xml.Linq;

public class SubmitService : IDisposable
{
    private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
    private readonly HttpListener _listener = new HttpListener();
    private readonly Dictionary<string, MemoryStream> _sessions = new Dictionary<string, MemoryStream>();
    private readonly string _folder, _user, _password;
    public string Url { get; private set; }

    public SubmitService(int port, string folder, string user, string password)
    {
        _folder = folder; _user = user; _password = password;
        Directory.CreateDirectory(folder);
        Url = "http://127.0.0.1:" + port + "/edpsubmit.asmx";
        _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        _listener.Start();
        new Thread(() => { try { while (true) Answer(_listener.GetContext()); } catch (Exception) when (!_listener.IsListening) { } }) { IsBackground = true }.Start();
    }

    private void Answer(HttpListenerContext context)
    {
        XElement call = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
        Func<string, string> arg = n => (string)call.Elements().FirstOrDefault(e => e.Name.LocalName == n);
        var answer = new XElement(call.Name.Namespace + (call.Name.LocalName + "Response"));
        try
        {
            switch (call.Name.LocalName)
            {
                case "authenticateUser":
                    string id = arg("user") == _user && arg("pwd") == _password ? Guid.NewGuid().ToString("N") : "";
                    if (id.Length > 0) lock (_sessions) _sessions[id] = new MemoryStream();
                    answer.Add(new XElement(call.Name.Namespace + "authenticateUserResult", id));
                    break;
                case "sendBytes":
                    Session(arg("sessionId")).Write(Convert.FromBase64String(arg("data")), int.Parse(arg("offset")), int.Parse(arg("length")));
                    break;
                case "sendBytesFinal":
                    byte[] bytes = Session(arg("sessionId")).ToArray();
                    string sum = BitConverter.ToString(MD5.Create().ComputeHash(bytes)).Replace("-", "").ToLowerInvariant();
                    if (sum != arg("checksum")) throw new InvalidDataException("The checksum does not match the bytes received.");
                    File.WriteAllBytes(Path.Combine(_folder, Path.GetFileName(arg("fileName"))), bytes);
                    lock (_sessions) _sessions.Remove(arg("sessionId"));
                    break;
                default: throw new InvalidOperationException("Unknown call " + call.Name.LocalName);
            }
        }
        catch (Exception ex)
        {
            context.Response.StatusCode = 500;
            answer = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", ex.Message));
        }
        context.Response.ContentType = "text/xml; charset=utf-8";
        using (var w = new StreamWriter(context.Response.OutputStream))
            w.Write(new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", answer))).ToString());
    }

    private MemoryStream Session(string id)
    {
        lock (_sessions) if (id != null && _sessions.ContainsKey(id)) return _sessions[id];
        throw new UnauthorizedAccessException("Unknown session.");
    }

    public void Dispose() { _listener.Close(); }

    public static void Main(string[] args)
    {
        using (var service = new SubmitService(int.Parse(args[0]), args[1], args[2], args[3]))
        {
            Console.WriteLine("Submit service at " + service.Url + ", files into " + Path.GetFullPath(args[1]));
            Thread.Sleep(Timeout.Infinite);
        }
    }
}

// The stand-in printer's OpenAPI endpoint (see Program.cs): HTTP POST /OpenAPI on 127.0.0.1, answering the SOAP
// messages that the SDK of part 005 (OpenApiSDKv3) sends. It checks the OpenAPI user and password of each message's
// header and the administrator password of AppReqLogin, reports its device information (sysName and MAC from the
// SNMP agent's MIB), and keeps the fonts/forms it is sent in memory, so that the list shows them and a delete removes
// them. A refused message gets HTTP 500 with a SOAP Fault. Start it in a program or a test: new OpenApiEndpoint(agent)
// .Start(0) picks a free port (see Port); the agent's OpenAPI URI object then names that port.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;

namespace DeviceStandIn
{
    public class OpenApiEndpoint : IDisposable
    {
        public const string OpenApiUriOid = "1.3.6.1.4.1.18334.1.1.2.1.5.7.8.1.1.5.1";
        const string SysNameOid = "1.3.6.1.2.1.1.5.0", MacOid = "1.3.6.1.2.1.2.2.1.6.1";
        const string Versions = "<OpenAPIVersion><Major>1</Major><Minor>0</Minor></OpenAPIVersion><OpenAPIVersion><Major>3</Major><Minor>0</Minor></OpenAPIVersion>";

        public class Font
        {
            public string Pdl, Type, Source, Name;
            public int Id;
            public byte[] Data;
        }

        readonly SnmpAgent m_agent;
        readonly List<Font> m_fonts = new List<Font>();
        readonly HashSet<string> m_sessions = new HashSet<string>();
        TcpListener m_listener;
        Thread m_thread;

        public string User { get; set; } = "user";
        public string Password { get; set; } = "password";
        public string AdminPassword { get; set; } = "admin";
        public string ModelName { get; set; } = "DRADEVIO StandIn 4500";
        /// <summary>The TCP port it listens on, once started.</summary>
        public int Port { get; private set; }

        /// <summary>agent (may be null) gives sysName and MAC, and gets the OpenAPI URI when started.</summary>
        public OpenApiEndpoint(SnmpAgent agent = null)
        {
            m_agent = agent;
            m_fonts.Add(new Font { Pdl = "PCL5", Type = "Font", Source = "Internal", Name = "Courier", Id = 0 });
            m_fonts.Add(new Font { Pdl = "PCL5", Type = "Font", Source = "Internal", Name = "Line Printer", Id = 1 });
            m_fonts.Add(new Font { Pdl = "PS", Type = "Font", Source = "Internal", Name = "Helvetica", Id = 0 });
        }

        /// <summary>The fonts/forms the device holds now.</summary>
        public List<Font> Fonts { get { lock (m_fonts) return m_fonts.ToList(); } }

        /// <summary>Listens on address (127.0.0.1 when null):port (0 picks a free one) until Stop.</summary>
        public void Start(int port, IPAddress address = null)
        {
            address = address ?? IPAddress.Loopback;
            m_listener = new TcpListener(address, port);
            m_listener.Start();
            Port = ((IPEndPoint)m_listener.LocalEndpoint).Port;
            m_agent?.SetValue(OpenApiUriOid, 's', "http://" + address + ":" + Port + "/OpenAPI");
            m_thread = new Thread(Serve) { IsBackground = true, Name = "DeviceStandIn OpenAPI" };
            m_thread.Start(m_listener);
        }

        public void Stop()
        {
            m_listener?.Stop();
            m_thread?.Join(2000);
            m_listener = null;
            m_thread = null;
        }

        public void Dispose() => Stop();

        void Serve(object state)
        {
            var listener = (TcpListener)state;
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => { using (client) { try { Answer(client.GetStream()); } catch (Exception e) { Console.Error.WriteLine("OpenAPI: " + e.Message); } } });
            }
        }

        void Answer(NetworkStream ns)
        {
            var head = new StringBuilder();
            while (!head.ToString().EndsWith("\r\n\r\n"))
            {
                int b = ns.ReadByte();
                if (b < 0) return;
                head.Append((char)b);
            }
            var headers = head.ToString().Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            string Header(string name) => headers.Skip(1).Where(h => h.StartsWith(name + ":", StringComparison.OrdinalIgnoreCase))
                .Select(h => h.Substring(name.Length + 1).Trim()).FirstOrDefault();
            if (!headers[0].StartsWith("POST /OpenAPI "))
            {
                Write(ns, "404 Not Found", "");
                return;
            }
            if ((Header("Expect") ?? "").Contains("100-continue")) Write(ns, null, null);
            // The body's length is taken only from Content-Length, whereas an HTTP/1.1 server must
            // also accept a body sent with Transfer-Encoding: chunked. Here a chunked request with
            // no Content-Length reads as an empty body. LoadXml then throws on the empty text, and
            // the handler in Serve closes the connection without any answer.
            var body = new byte[int.Parse(Header("Content-Length") ?? "0")];
            for (int read = 0; read < body.Length;)
            {
                int n = ns.Read(body, read, body.Length - read);
                if (n <= 0) return;
                read += n;
            }
            string soap = Encoding.UTF8.GetString(body);
            byte[] attachment = null;
            string type = Header("Content-Type") ?? "";
            if (type.StartsWith("multipart/related"))
            {
                string boundary = "--" + type.Substring(type.IndexOf("boundary=") + 9).Trim('"');
                var parts = soap.Split(new[] { boundary }, StringSplitOptions.None)
                    .Where(p => p.Contains("\r\n\r\n")).Select(p => p.Substring(p.IndexOf("\r\n\r\n") + 4).Trim()).ToArray();
                soap = parts[0];
                attachment = parts.Length > 1 ? Convert.FromBase64String(parts[1]) : null;
            }
            string fault;
            string answer = Handle(soap, attachment, out fault);
            Write(ns, fault == null ? "200 OK" : "500 Internal Server Error", Envelope(fault == null ? answer
                : "<SOAP-ENV:Fault><faultcode>SOAP-ENV:Client</faultcode><faultstring>" + fault + "</faultstring></SOAP-ENV:Fault>"));
        }

        string Handle(string soap, byte[] attachment, out string fault)
        {
            fault = null;
            var doc = new XmlDocument();
            doc.LoadXml(soap);
            XmlElement msg = doc.DocumentElement.ChildNodes.OfType<XmlElement>().First(e => e.LocalName == "Body")
                .ChildNodes.OfType<XmlElement>().First();
            string name = msg.LocalName, res = name.Replace("AppReq", "AppRes");
            if (name == "AppReqGetModel")
                return "<" + res + "><ProductMode>Normal</ProductMode>" + Versions + "</" + res + ">";
            if (Text(doc.DocumentElement, "UserName") != User || Text(doc.DocumentElement, "Password") != Password)
            {
                fault = "Authentication";
                return null;
            }
            string session = Text(msg, "SessionID");
            switch (name)
            {
                case "AppReqGetDeviceInfo":
                    string mac = m_agent?.Octets(MacOid) is byte[] m ? string.Join(":", m.Select(x => x.ToString("X2"))) : "02:00:00:00:00:01";
                    return "<" + res + "><ModelName>" + Esc(ModelName) + "</ModelName><SysName>" + Esc(m_agent?[SysNameOid] ?? "standin")
                        + "</SysName><MacAddress>" + mac + "</MacAddress><ProductMode>Normal</ProductMode><Ram>true</Ram><Hdd>true</Hdd>"
                        + "<PdlList><Pdl><Type>PCL5</Type><Control></Control></Pdl><Pdl><Type>PS</Type><Control></Control></Pdl></PdlList>"
                        + Versions + "</" + res + ">";
                case "AppReqLogin":
                    if (Text(msg, "AdminPassword") != AdminPassword)
                    {
                        fault = "AdminPassword";
                        return null;
                    }
                    string id = Guid.NewGuid().ToString("N");
                    lock (m_sessions) m_sessions.Add(id);
                    return "<" + res + "><SessionID>" + id + "</SessionID></" + res + ">";
                case "AppReqLogout":
                    lock (m_sessions) m_sessions.Remove(session ?? "");
                    return "<" + res + "/>";
                case "AppReqGetFontList":
                    lock (m_fonts)
                        return "<" + res + ">" + string.Concat(m_fonts.Select(f => "<Font><Pdl>" + f.Pdl + "</Pdl><Type>" + f.Type + "</Type><Source>"
                            + f.Source + "</Source><Name>" + Esc(f.Name) + "</Name><ID>" + f.Id + "</ID></Font>")) + "</" + res + ">";
                case "AppReqAddFont":
                case "AppReqDeleteFont":
                    lock (m_sessions)
                        if (session == null || !m_sessions.Contains(session))
                        {
                            fault = "NotLoggedIn";
                            return null;
                        }
                    var font = new Font { Pdl = Text(msg, "Pdl"), Type = Text(msg, "Type"), Source = Text(msg, "Source"), Name = Text(msg, "Name"), Id = int.Parse(Text(msg, "ID") ?? "0"), Data = attachment };
                    if (font.Source != "Ram" && font.Source != "Hdd")
                        fault = "BadSource";
                    else if (name == "AppReqAddFont" && attachment == null)
                        fault = "NoFile";
                    else
                        lock (m_fonts)
                        {
                            // PCL entries are known by their ID, PS entries by their name
                            var same = m_fonts.FindIndex(f => f.Pdl == font.Pdl && f.Type == font.Type && f.Source == font.Source
                                && (font.Pdl == "PCL5" ? f.Id == font.Id : f.Name == font.Name));
                            if (name == "AppReqAddFont")
                            {
                                if (same >= 0) m_fonts[same] = font; else m_fonts.Add(font);
                            }
                            else if (same >= 0) m_fonts.RemoveAt(same);
                            else fault = "NotFound";
                        }
                    return "<" + res + "/>";
            }
            fault = "UnknownMessage";
            return null;
        }

        static string Text(XmlElement e, string name) => e.GetElementsByTagName(name).Cast<XmlNode>().Select(n => n.InnerText).FirstOrDefault();

        static string Esc(string s) => System.Security.SecurityElement.Escape(s ?? "");

        static string Envelope(string body) =>
            "<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\"><SOAP-ENV:Body>" + body + "</SOAP-ENV:Body></SOAP-ENV:Envelope>";

        // status null: the interim "100 Continue"
        static void Write(NetworkStream ns, string status, string body)
        {
            byte[] data = Encoding.UTF8.GetBytes(body ?? "");
            string head = status == null ? "HTTP/1.1 100 Continue\r\n\r\n"
                : "HTTP/1.1 " + status + "\r\nContent-Type: text/xml; charset=\"utf-8\"\r\nConnection: close\r\nContent-Length: " + data.Length + "\r\n\r\n";
            byte[] h = Encoding.ASCII.GetBytes(head);
            ns.Write(h, 0, h.Length);
            if (status != null) ns.Write(data, 0, data.Length);
        }
    }
}

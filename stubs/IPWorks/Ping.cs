// Stand-in for the commercial nsoftware.IPWorks component (see Snmpmgr.cs): ICMP echo through
// System.Net.NetworkInformation.Ping.
using System;
using System.ComponentModel;
using System.Net.NetworkInformation;

namespace nsoftware.IPWorks
{
    public class PingResponseEventArgs : EventArgs
    {
        /// <summary>"OK" when the host answered; otherwise the reply's status.</summary>
        public string ResponseStatus { get; internal set; }
    }

    public class PingErrorEventArgs : EventArgs { }

    public delegate void OnPingResponseHandler(object sender, PingResponseEventArgs e);
    public delegate void OnPingErrorHandler(object sender, PingErrorEventArgs e);

    public class Ping : Component
    {
        public event OnPingResponseHandler OnResponse;
        public event OnPingErrorHandler OnError;

        /// <summary>Seconds to wait for the echo reply.</summary>
        public int Timeout { get; set; } = 60;

        /// <summary>Sends one echo request and raises OnResponse with its answer, or OnError when none comes within Timeout.
        /// The host is an IP address in text (its caller checks addresses); other text throws, and no name is looked up.</summary>
        public void PingHost(string host)
        {
            using (var ping = new System.Net.NetworkInformation.Ping())
            {
                var reply = ping.Send(System.Net.IPAddress.Parse(host), Math.Max(1, Timeout) * 1000);
                if (reply.Status == IPStatus.TimedOut) OnError?.Invoke(this, new PingErrorEventArgs());
                else OnResponse?.Invoke(this, new PingResponseEventArgs { ResponseStatus = reply.Status == IPStatus.Success ? "OK" : reply.Status.ToString() });
            }
        }
    }
}

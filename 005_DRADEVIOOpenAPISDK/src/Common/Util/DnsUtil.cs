using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using DRADEVIO.OpenAPISDK.Common.Logging;

namespace DRADEVIO.OpenAPISDK.Common.Util
{
	/// <summary>
	/// 自装置のIPアドレスを得る（ネットワークには問い合わせない）
	/// </summary>
	public static class DnsUtil
	{
		/// <summary>
		/// 稼動中のインターフェースの最初の IPv4 アドレス。無ければ "127.0.0.1"。
		/// </summary>
		public static string GetOwnIPAddress(string hostName, LoggingAbstract log)
		{
			try
			{
				foreach (NetworkInterface ni in NetworkInterface.GetAllNetworkInterfaces())
				{
					if (ni.OperationalStatus != OperationalStatus.Up || ni.NetworkInterfaceType == NetworkInterfaceType.Loopback)
					{
						continue;
					}
					foreach (UnicastIPAddressInformation ua in ni.GetIPProperties().UnicastAddresses)
					{
						if (ua.Address.AddressFamily == AddressFamily.InterNetwork && !IPAddress.IsLoopback(ua.Address))
						{
							return ua.Address.ToString();
						}
					}
				}
			}
			catch (System.Exception e)
			{
				if (log != null)
				{
					// A failure is logged as a warning without an address and then falls through
					// to the loopback default. With a null log, the failure is silent.
					log.Warn(null, "DnsUtil.GetOwnIPAddress() catch Exception", e);
				}
			}
			return "127.0.0.1";
		}

		public static string GetHostIPAddress()
		{
			return GetOwnIPAddress(null, null);
		}
	}
}

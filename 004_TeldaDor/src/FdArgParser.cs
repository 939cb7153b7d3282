using System;
using System.Net;

namespace TeldaDor
{
	/// <summary>
	/// コマンドライン引数の解析. Switches (- or /, any case), each followed by its value:
	///   -ip address-or-DNS-name  -name registration-name  -mac MAC-address
	///   -culture ja|en|fr|de|it|es|def  -dan data-access-number (decimal)
	/// </summary>
	public class FdArgParser
	{
		public string IpAddressOrDNS;
		public string RegDevName;
		public string MacAddress;
		public string CultureUI;
		public string DataAccessNumber;

		/// <summary>
		/// false for an unknown switch, a switch without a value, no address, or a data access
		/// number that is not a decimal number.
		/// </summary>
		public bool Parse(string[] args)
		{
			if (args == null)
				return false;
			for (int i = 0; i < args.Length; i += 2)
			{
				string sw = args[i];
				if (i + 1 >= args.Length || sw.Length < 2 || (sw[0] != '-' && sw[0] != '/'))
					return false;
				string val = args[i + 1];
				switch (sw.Substring(1).ToLowerInvariant())
				{
					case "ip": IpAddressOrDNS = val; break;
					case "name": RegDevName = val; break;
					case "mac": MacAddress = val; break;
					case "culture": CultureUI = val; break;
					case "dan": DataAccessNumber = val; break;
					default: return false;
				}
			}
			int num;
			if (DataAccessNumber != null && !int.TryParse(DataAccessNumber, System.Globalization.NumberStyles.None, null, out num))
				return false;
			return !string.IsNullOrEmpty(IpAddressOrDNS);
		}

		/// <summary>
		/// IPv4アドレス(ドット区切り4つの10進数)か
		/// </summary>
		public static bool IsIpAddress(string s)
		{
			if (s == null)
				return false;
			string[] parts = s.Split('.');
			if (parts.Length != 4)
				return false;
			foreach (string p in parts)
			{
				int n;
				if (p.Length == 0 || p.Length > 3 || !int.TryParse(p, System.Globalization.NumberStyles.None, null, out n) || n > 255)
					return false;
			}
			return true;
		}
	}
}

/*
 * Carries a device's IP and MAC address strings as plain settable properties with no checks.
 * ToString writes the IP, then a space and the MAC, and gives the IP alone when the MAC is null.
 */
namespace DRADEVIO.OpenAPISDK.BaseLayer.DataModels
{
	/// <summary>
	/// デバイスのネットワーク情報（検索結果、要求元フィルタ）
	/// </summary>
	public class DeviceNetDescription
	{
		private string m_IPAddress;
		private string m_MacAddress;

		public DeviceNetDescription()
		{
		}

		/// <summary>
		/// IPアドレス（要求元フィルタでは "NOT_SELECT" も入る）
		/// </summary>
		public string IPAddress
		{
			get { return m_IPAddress; }
			set { m_IPAddress = value; }
		}

		/// <summary>
		/// MACアドレス（"00.11.22.33.44.55" 形式、不明時は null）
		/// </summary>
		public string MacAddress
		{
			get { return m_MacAddress; }
			set { m_MacAddress = value; }
		}

		public override string ToString()
		{
			return m_IPAddress + (m_MacAddress == null ? "" : " " + m_MacAddress);
		}
	}
}

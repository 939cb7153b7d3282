namespace DRADEVIO.OpenAPISDK.BaseLayer.DataModels
{
	#region 設定クラス群

	/// <SUMMARY>
	/// プロトコルパラメータの設定
	/// </SUMMARY>
	internal class SettingProtcolParameter
	{
		/// <SUMMARY>
		/// UPnP設定
		/// </SUMMARY>
		private UPnPSetting m_UPnPSetting;

		/// <SUMMARY>
		/// SNMP設定
		/// </SUMMARY>
		private SNMPSetting m_SNMPSetting;

		/// <SUMMARY>
		/// ブロードキャストアドレス
		/// </SUMMARY>
		private string m_BroadcastAddress;

		/// <SUMMARY>
		///	開始Pingアドレス
		/// </SUMMARY>
		private string m_StartPingIPAddress;

		/// <SUMMARY>
		///	終了Pingアドレス
		/// </SUMMARY>
		private string m_EndPingIPAddress;

		/// <SUMMARY>
		///	Ping送信回数
		/// </SUMMARY>
		private short m_PingRetry;

		/// <SUMMARY>
		/// SettingProtcolParameterクラスの初期化
		/// </SUMMARY>
		public SettingProtcolParameter()
		{
		}

		/// <summary>
		/// Empty, so disposing releases nothing, including the UPnP and SNMP setting objects.
		/// </summary>
		public virtual void Dispose()
		{
		}

		#region プロパティ

		/// <SUMMARY>
		/// ブロードキャストアドレス
		/// </SUMMARY>
		public string BroadcastAddress
		{
			get { return this.m_BroadcastAddress; }
			set { this.m_BroadcastAddress = value; }
		}

		/// <SUMMARY>
		/// 終了Pingアドレス
		/// </SUMMARY>
		public string EndPingIPAddress
		{
			get { return this.m_EndPingIPAddress; }
			set { this.m_EndPingIPAddress = value; }
		}

		/// <SUMMARY>
		/// Ping送信回数
		/// </SUMMARY>
		public short PingRetry
		{
			get { return this.m_PingRetry; }
			set { this.m_PingRetry = value; }
		}

		/// <SUMMARY>
		/// SNMPクラス
		/// </SUMMARY>
		public SNMPSetting SNMPSetting
		{
			get { return this.m_SNMPSetting; }
			set { this.m_SNMPSetting = value; }
		}

		/// <SUMMARY>
		/// 開始Pingアドレス
		/// </SUMMARY>
		public string StartPingIPAddress
		{
			get { return this.m_StartPingIPAddress; }
			set { this.m_StartPingIPAddress = value; }
		}

		/// <SUMMARY>
		/// UPnPクラス
		/// </SUMMARY>
		public UPnPSetting UPnPSetting
		{
			get { return this.m_UPnPSetting; }
			set { this.m_UPnPSetting = value; }
		}

		#endregion
	}
	#endregion
}

namespace DRADEVIO.OpenAPISDK.BaseLayer.DataModels
{
	/// <SUMMARY>
	/// SNMP設定（SettingProtcolParameter が保持する）
	/// </SUMMARY>
	internal class SNMPSetting
	{
	}

	/// <SUMMARY>
	/// UPnP設定（SettingProtcolParameter が保持する）
	/// </SUMMARY>
	internal class UPnPSetting
	{
	}
}

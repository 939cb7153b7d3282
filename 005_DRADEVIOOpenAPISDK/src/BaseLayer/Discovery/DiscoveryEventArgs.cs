/*
 * Event argument types for device discovery: one each for a search response, an advertise and a
 * byebye notification. Each carries the device's network description in a public field, and the
 * advertise and byebye types also carry the device description URI as a string.
 */
using System;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;

namespace DRADEVIO.OpenAPISDK.BaseLayer.Discovery
{
	/// <SUMMARY>
	/// Searchを受けた時のデバイス情報を通知するcEventArgs
	/// </SUMMARY>
	public class cEventArgs_Search : EventArgs
	{
		#region cEventArgsのpublic変数
		public DeviceNetDescription deviceInfo;
		#endregion
	}

	/// <SUMMARY>
	/// Advertiseを受けた時のデバイス情報を通知するcEventArgs
	/// </SUMMARY>
	public class cEventArgs_Advertise : EventArgs
	{
		#region cEventArgsのpublic変数
		public DeviceNetDescription deviceInfo;
		public string DeviceDescriptionURI;
		#endregion
	}

	/// <SUMMARY>
	/// ByeByeを受けた時のデバイス情報を通知するcEventArgs
	/// </SUMMARY>
	public class cEventArgs_ByeBye : EventArgs
	{
		#region cEventArgsのpublic変数
		public DeviceNetDescription deviceInfo;
		public string DeviceDescriptionURI;
		#endregion
	}
}

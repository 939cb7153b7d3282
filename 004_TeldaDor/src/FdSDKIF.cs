/*
 * Wraps the OpenApiSDKv3 calls that the rest of the program uses: connect, log in, log out,
 * disconnect, read the product mode and copy device information. Each integer SDK result is mapped
 * to eFdSDKIFError. FdDevInfo.ModelId is the state these pieces share. GetModel or SetDevInfo
 * writes it, and FdInfo.GetSDK reads it to choose one of two SDK handles, so the mode should be
 * known before a handle is chosen. Callers such as OpenAPISDKIFForm connect, then log in, and
 * finish by logging out and then disconnecting.
 */
using System;
using System.Diagnostics;
using DRADEVIO.OpenApiSDKv3.Outer;
using DRADEVIO.OpenApiSDKv3.Struct;

namespace TeldaDor
{
	/// <summary>
	/// SDK呼び出しの結果
	/// </summary>
	public enum eFdSDKIFError
	{
		/// <summary>
		/// ToError returns this only when the SDK result equals RESULT_OK.
		/// </summary>
		ERROR_NONE,
		/// <summary>
		/// ToError returns this for RESULT_AUTH_ERROR, which lets a caller tell a refused
		/// credential apart from other failures.
		/// </summary>
		ERROR_PASSWORD,
		/// <summary>
		/// ToError returns this for every other non-OK result.
		/// </summary>
		ERROR_OTHER
	}

	/// <summary>
	/// 機器の製品モード (FdDevInfo.ModelId): decides which SDK handle the device uses
	/// </summary>
	public enum FdProductMode
	{
		/// <summary>
		/// The default until GetModel or SetDevInfo sets the mode; GetSDK treats it the same as
		/// Normal.
		/// </summary>
		Unknown,
		Normal,
		Mirage3rd
	}

	/// <summary>
	/// SDKのハンドル: cls_lSDKv2 for normal devices, m3_ISDKv2 for Mirage3rd devices
	/// </summary>
	public partial class FdInfo
	{
		/// <summary>
		/// Two separate instances, so each handle keeps its own connection and IsConnected state.
		/// </summary>
		private OpenApiSDKv3 sdkv2 = new OpenApiSDKv3();
		private OpenApiSDKv3 m3Sdkv2 = new OpenApiSDKv3();

		/// <summary>
		/// GetSDK reads the backing fields, so a handle replaced through these setters is the one
		/// it returns.
		/// </summary>
		public OpenApiSDKv3 cls_lSDKv2 { get { return sdkv2; } set { sdkv2 = value; } }
		public OpenApiSDKv3 m3_ISDKv2 { get { return m3Sdkv2; } set { m3Sdkv2 = value; } }

		/// <summary>the SDK handle of a device</summary>
		public OpenApiSDKv3 GetSDK(FdDevInfo dev)
		{
			// Only Mirage3rd selects m3Sdkv2; both Normal and Unknown get sdkv2.
			return dev.IsProductModeMirage3rd() ? m3Sdkv2 : sdkv2;
		}
	}

	public partial class FdDevInfo
	{
		public FdProductMode ModelId = FdProductMode.Unknown;

		public bool IsProductModeMirage3rd()
		{
			return ModelId == FdProductMode.Mirage3rd;
		}

		public bool IsProductModeUnkown()
		{
			return ModelId == FdProductMode.Unknown;
		}

		/// <summary>
		/// SetDevInfo calls this before adding entries again, so reading the device twice does not
		/// leave duplicates.
		/// </summary>
		public void ClearPdlInfoList()
		{
			pdlInfoList.Clear();
		}
	}

	/// <summary>
	/// SDK (OpenApiSDKv3) の呼び出し口
	/// </summary>
	public class FdSDKIF
	{
		/// <summary>
		/// Shares MainForm's switch, so the trace level set there also applies here.
		/// </summary>
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		/// <summary>
		/// OpenAPISDKIFForm の処理種別. Every caller's number names the same job: the plug-in
		/// sends the add as 10.
		/// </summary>
		public enum eOpenAPISDKIFKind : uint
		{
			AddFonts = 1,
			DeleteFonts = 2,
			Search = 3,
			GetFonts = 4,
			RefreshFonts = 5,
			InitLocaleData = 7,
			GetRegInfo = 8,
			CheckDevSettings = 9,
			AddFontsCollectively = 10
		}

		/// <summary>OpenAPIをSSLで使う</summary>
		public static bool Ssl = false;

		/// <summary>
		/// 製品モードの取得 (asks the device before any session; Unknown when it does not answer)
		/// </summary>
		public static FdProductMode GetModel(OpenApiSDKv3 sdk, FdDevInfo dev, object reserved)
		{
			// Uses IpAddress and falls back to DnsName only when IpAddress is null; an empty
			// string is still passed on.
			string mode = sdk.GetModel(dev.IpAddress ?? dev.DnsName, dev.OpenApiPortNum, Ssl);
			Trace.WriteLineIf(trcSwitch.TraceInfo, "[FdSDKIF.GetModel] " + mode);
			// A null answer leaves the mode Unknown, so SendJob asks the device again the next
			// time it runs.
			if (mode == null)
				return FdProductMode.Unknown;
			// Any non-null answer other than exactly "Mirage3rd" counts as Normal; for example
			// "mirage3rd" or "" both give Normal.
			return mode == "Mirage3rd" ? FdProductMode.Mirage3rd : FdProductMode.Normal;
		}

		/// <summary>
		/// The address comes from the parameter, but the port comes from dev.OpenApiPortNum.
		/// </summary>
		public static eFdSDKIFError SDKConnect(OpenApiSDKv3 sdk, FdDevInfo dev, string ipAddressOrDns, string user, string password)
		{
			return ToError(sdk, sdk.Connect(ipAddressOrDns, dev.OpenApiPortNum, Ssl, user, password));
		}

		public static eFdSDKIFError M3SDKConnect(OpenApiSDKv3 m3, string ipAddress, int port, string user, string password)
		{
			return ToError(m3, m3.Connect(ipAddress, port, Ssl, user, password));
		}

		public static eFdSDKIFError DevLogin(OpenApiSDKv3 sdk, string adminPassword, bool bAdmin)
		{
			return ToError(sdk, sdk.Login(adminPassword));
		}

		public static eFdSDKIFError M3DevLogin(OpenApiSDKv3 m3, string adminPassword, bool bAdmin)
		{
			return DevLogin(m3, adminPassword, bAdmin);
		}

		public static void DevLogout(OpenApiSDKv3 sdk)
		{
			sdk.Logout();
		}

		public static void M3DevLogout(OpenApiSDKv3 m3)
		{
			m3.Logout();
		}

		public static void SDKDisConnect(OpenApiSDKv3 sdk)
		{
			sdk.Disconnect();
		}

		public static void M3SDKDisConnect(OpenApiSDKv3 m3)
		{
			m3.Disconnect();
		}

		/// <summary>
		/// 機器情報を FdDevInfo に写す (model, sysName, MAC, RAM/HDD, PDL control types, OpenAPI versions)
		/// </summary>
		public static void SetDevInfo(cDeviceInfo info, FdDevInfo dev)
		{
			dev.ModelName = info.ModelName;
			dev.SysName = info.SysName;
			dev.MacAddress = info.MacAddress;
			// This uses the same string test as GetModel, so the reported ProductMode decides
			// which handle GetSDK picks afterwards.
			dev.ModelId = info.ProductMode == "Mirage3rd" ? FdProductMode.Mirage3rd : FdProductMode.Normal;
			dev.InstalledRam = info.RamInstalled;
			dev.InstalledHdd = info.HddInstalled;
			// PDL "PS" maps to PS, "PCL5" to PCL5 and anything else to Unknown; control "Peerless"
			// maps to Peerless and anything else to Unknown.
			dev.ClearPdlInfoList();
			foreach (cPdlInfo p in info.PdlList)
				dev.AddPdlInfoList(p.Pdl == "PS" ? FdPdlType.PS : p.Pdl == "PCL5" ? FdPdlType.PCL5 : FdPdlType.Unknown,
					p.Control == "Peerless" ? FdCtrlType.Peerless : FdCtrlType.Unknown);
			// The version list is also rebuilt from scratch; GetFonts in OpenAPISDKIFForm scans it
			// for a usable major version.
			dev.ClearOpenApiVerInfoList();
			foreach (cVersion v in info.OpenAPIVersions)
				dev.AddOpenApiVerInfoList(v.Major, v.Minor);
		}

		private static eFdSDKIFError ToError(OpenApiSDKv3 sdk, int ret)
		{
			// On OK nothing is traced. Otherwise LastError is written at warning level, and the
			// code is narrowed to PASSWORD or OTHER.
			if (ret == OpenApiSDKv3.RESULT_OK)
				return eFdSDKIFError.ERROR_NONE;
			Trace.WriteLineIf(trcSwitch.TraceWarning, "[FdSDKIF] " + sdk.LastError);
			return ret == OpenApiSDKv3.RESULT_AUTH_ERROR ? eFdSDKIFError.ERROR_PASSWORD : eFdSDKIFError.ERROR_OTHER;
		}
	}
}

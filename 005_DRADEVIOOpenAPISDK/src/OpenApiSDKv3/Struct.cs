/*
 * Plain data classes that the v3 SDK fills from device answers or sends in requests. The array
 * fields start empty rather than null. The certificate classes create their nested objects up
 * front, so Get_DevSSLCertificate can assign Issuer, Subject and the validity strings directly.
 */
namespace DRADEVIO.OpenApiSDKv3.Struct
{
	/// <summary>機器情報 (AppResGetDeviceInfo)</summary>
	public class cDeviceInfo
	{
		public string ModelName;
		public string SysName;
		public string MacAddress;
		/// <summary>製品モード: "Normal" or "Mirage3rd"</summary>
		public string ProductMode;
		public bool RamInstalled;
		public bool HddInstalled;
		/// <summary>
		/// Empty arrays let callers loop over them without a null check, even before ReadDeviceInfo
		/// fills them.
		/// </summary>
		public cPdlInfo[] PdlList = new cPdlInfo[0];
		public cVersion[] OpenAPIVersions = new cVersion[0];
	}

	/// <summary>PDL ("PCL5", "PS") と制御方式 ("Peerless" or empty)</summary>
	public class cPdlInfo
	{
		public string Pdl;
		public string Control;

		public cPdlInfo(string pdl, string control)
		{
			Pdl = pdl;
			Control = control;
		}
	}

	/// <summary>OpenAPIのバージョン</summary>
	public class cVersion
	{
		public int Major;
		public int Minor;

		public cVersion(int major, int minor)
		{
			Major = major;
			Minor = minor;
		}
	}

	/// <summary>フォント／フォーム1件: Pdl "PCL5"/"PS", Type "Font"/"Macro", Source "Internal"/"Ram"/"Hdd"</summary>
	public class cFontInfo
	{
		public string Pdl;
		public string Type;
		public string Source;
		public string Name;
		public int ID;
	}
}

namespace DRADEVIO.OpenApiSDKv3.Outer.Struct
{
	/// <summary>装置のSSL証明書 (Get_DevSSLCertificate)</summary>
	public class cGetDevSSLCertificateOPData
	{
		/// <summary>
		/// Created at construction so tbsCertificateInf.Validity is never null when its fields are
		/// set.
		/// </summary>
		public cTbsCertificate tbsCertificateInf = new cTbsCertificate();
	}

	public class cTbsCertificate
	{
		public string Issuer;
		public string Subject;
		public cValidity Validity = new cValidity();
	}

	public class cValidity
	{
		public string notBefore;
		public string notAfter;
	}
}

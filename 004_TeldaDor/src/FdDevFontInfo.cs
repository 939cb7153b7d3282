using System;

namespace TeldaDor
{
	/// <summary>
	/// フォント／フォーム1件の情報 (a device's font or form, or a pending entry of a list)
	/// </summary>
	public class FdDevFontInfo
	{
		public FdPdlType PdlType = FdPdlType.Unknown;
		public FdFileType FileType = FdFileType.Unknown;
		public FdSource Source = FdSource.Unknown;
		/// <summary>file path of a pending entry, the device's name of a device entry</summary>
		public string Name;
		/// <summary>ID; negative when it was given automatically</summary>
		public int Id;
		public FdExecFlags ExecFlags = FdExecFlags.None;
		// PCL font metrics (Mirage3rd devices)
		public double Pitch;
		public double Height;
		public int Orientation;
		public int Weight;
		public bool Scalable;

		public FdDevFontInfo()
		{
		}

		public FdDevFontInfo CopyTo()
		{
			return (FdDevFontInfo)MemberwiseClone();
		}
	}

	/// <summary>
	/// 既定の機器パスワード (saved as FdBinDataDefault)
	/// </summary>
	public class FdDefaultInfo
	{
		public bool DefaultOnOff;
		public string AdminPassword;
		public bool SaveAdminPwd;
		public string OpenApiLoginName;
		public string OpenApiPassword;
		public bool SaveOpenApiPwd;

		public FdDefaultInfo()
		{
		}

		public FdDefaultInfo(FdDefaultInfo f)
		{
			if (f != null)
			{
				DefaultOnOff = f.DefaultOnOff;
				AdminPassword = f.AdminPassword;
				SaveAdminPwd = f.SaveAdminPwd;
				OpenApiLoginName = f.OpenApiLoginName;
				OpenApiPassword = f.OpenApiPassword;
				SaveOpenApiPwd = f.SaveOpenApiPwd;
			}
		}
	}

	/// <summary>
	/// 探索範囲 (one search range: address and subnet mask, SNMP settings)
	/// </summary>
	public class FdDevSrchInfo
	{
		public string IPAddress = "127.0.0.1";
		public string SubnetMask = "255.255.255.255";
		public string Snmpv1ComName = "public";
		public string Snmpv3UserName = "";
		public string Snmpv3ContextName = "";
		public int SnmpPortNum = 161;

		public FdDevSrchInfo CopyTo()
		{
			return (FdDevSrchInfo)MemberwiseClone();
		}
	}

	/// <summary>
	/// OpenAPIのバージョン
	/// </summary>
	public class FdDevVerInfo
	{
		public int Major;
		public int Minor;

		public FdDevVerInfo(int major, int minor)
		{
			Major = major;
			Minor = minor;
		}
	}

	/// <summary>
	/// 処理ログ1件
	/// </summary>
	public class FdDevLogInfo
	{
		public FdTimeInfo TimeInfo = new FdTimeInfo();
		public FdResult Result;
		public int OprtType;
		public FdPdlType PdlType;
		public FdFileType FileType;
		public int Id;
		public string Name;
		public FdSource Source;
	}

	/// <summary>
	/// 機器へのジョブのエラー一覧
	/// </summary>
	public class FdErrorDetailsJobCollection : System.Collections.CollectionBase
	{
		public int Add(FdErrorDetailsJobToDevice detail)
		{
			return List.Add(detail);
		}

		public FdErrorDetailsJobToDevice this[int index]
		{
			get { return (FdErrorDetailsJobToDevice)List[index]; }
		}
	}
}

using System;

namespace TeldaDor
{
	/// <summary>
	/// プリンタ言語 (NPDL and UN are other callers' names for Unknown)
	/// </summary>
	public enum FdPdlType
	{
		Unknown,
		PCL5,
		PS,
		NPDL = Unknown,
		UN = Unknown
	}

	/// <summary>
	/// ファイル種別 (NFile and UN are other callers' names for Unknown)
	/// </summary>
	public enum FdFileType
	{
		Unknown,
		Font,
		Macro,
		NFile = Unknown,
		UN = Unknown
	}

	/// <summary>
	/// フォント配置先 (None and UN are other callers' names for Unknown)
	/// </summary>
	public enum FdSource
	{
		Unknown,
		Internal,
		Ram,
		Hdd,
		None = Unknown,
		UN = Unknown
	}

	/// <summary>
	/// PDLの制御方式
	/// </summary>
	public enum FdCtrlType
	{
		Unknown,
		Peerless
	}

	/// <summary>
	/// フォント処理状態. The low two bits are the add flags (DeleteFontForm masks them with 3).
	/// </summary>
	[Flags]
	public enum FdExecFlags
	{
		None = 0,
		Adding = 1,
		Added = 2,
		Deleting = 4,
		Deleted = 8,
		Import = 16,
		/// <summary>the delete flags that an imported entry loses</summary>
		ImportAll = Deleting | Deleted
	}

	/// <summary>
	/// デバイスアクセスの終了種別
	/// </summary>
	public enum FdEndType
	{
		Success = 0,
		OtherError = 3
	}

	/// <summary>
	/// 処理結果 (Import/Export compare with 1)
	/// </summary>
	public enum FdResult
	{
		Error = 0,
		Success = 1
	}

	/// <summary>
	/// 取得種別: an OpenAPISDKIFForm kind, cast to uint (RegDeviceForm reads the SDK's
	/// setting data, kind 7, before a search)
	/// </summary>
	public enum eAcqType : uint
	{
		atFontSetting1 = 7
	}
}

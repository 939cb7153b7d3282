namespace TeldaDor.PluginGui
{
	/// <summary>
	/// FdDevInfo.Attribute のビット as the bulk screens name them (the same bits MainForm writes
	/// as literals and FDDBG_* constants).
	/// </summary>
	[System.Flags]
	public enum DevInfoAttribute : uint
	{
		TemporaryAdd			= 1,		// 一時追加 (set on every device handed over by the device manager)
		FontRetrieving			= 2,		// 処理中の機器 (FdInfo.GetCurConDevInfo)
		ListOnly				= 16,		// 一覧のみ (marked for deletion)
		FontRetrievedSuccess	= 128,		// 機器情報取得済み
		LoginSuccess			= 256,		// 一括処理の対象として確認済み
		TroubleAPIWarning		= 1024		// ログイン済み
	}
}

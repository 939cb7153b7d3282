namespace TeldaDor.PluginGui
{
	/// <summary>
	/// BulkProcessBase.ConfirmDevice の戻り値
	/// </summary>
	public enum ConfirmDeviceResult : int
	{
		kErrorAtAPI	= -1,	// 中止 (the user stopped the whole job)
		Cancel		= 0,	// この機器は失敗
		OK			= 1
	}
}

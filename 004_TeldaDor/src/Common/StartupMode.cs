namespace TeldaDor.Common
{
	/// <summary>
	/// 起動方法 (BaseForm.startupMode). Normal: the standalone program's menus; the others: the
	/// device manager's plug-in actions (bulk add, bulk delete, and the add/delete screen of one device).
	/// </summary>
	public enum StartupMode : int
	{
		Normal				= 0,
		Plugin				= 1,
		AddCollectively		= 2,
		DeleteCollectively	= 3
	}
}

namespace TeldaDor
{
	/// <summary>
	/// データ管理の型
	/// </summary>
	public class FdDataMgr
	{
		/// <summary>
		/// 機器の属性 (FdDevInfo.Attribute, the bits of FdDevInfo.eAttribute)
		/// </summary>
		public enum E_ATTRIBUTE : uint
		{
			laNew = 1,
			laManualAdd = 2,
			laExist = 8,
			laDelete = 16
		}
	}
}

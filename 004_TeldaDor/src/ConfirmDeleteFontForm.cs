using System;
using System.Collections;

namespace TeldaDor
{
	/// <summary>
	/// 削除の確認 (DeleteFontForm): lists the Deleting entries of the list; OK deletes them.
	/// </summary>
	public class ConfirmDeleteFontForm : ConfirmAddFontForm
	{
		public ConfirmDeleteFontForm(ArrayList devFontInfoList) : base(devFontInfoList, FdExecFlags.Deleting, null)
		{
		}
	}
}

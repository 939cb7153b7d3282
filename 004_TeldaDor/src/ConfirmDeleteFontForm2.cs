using System;
using System.Collections;

namespace TeldaDor
{
	/// <summary>
	/// 一括削除の確認: the Deleting entries of the collective delete list and the devices
	/// confirmed for the job.
	/// </summary>
	public class ConfirmDeleteFontForm2 : ConfirmAddFontForm
	{
		public ConfirmDeleteFontForm2(FdInfo fdInfo) : base(fdInfo.DevFontInfoList3, FdExecFlags.Deleting, fdInfo.DevInfoList)
		{
		}
	}
}

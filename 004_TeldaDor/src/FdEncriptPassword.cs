// The derivation of the administrator password from the data access number is not in the sources: this class hands on the number as it is.
using System;

namespace TeldaDor
{
	/// <summary>
	/// データアクセス番号から管理者パスワードを得る. The number handed over on the command line
	/// is the device's numeric administrator password.
	/// </summary>
	public class FdEncriptPassword
	{
		public string GetAdminPassword(int dataAccessNumber)
		{
			return dataAccessNumber.ToString();
		}
	}
}

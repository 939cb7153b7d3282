using System;
using System.IO;
using Microsoft.Win32;

namespace TeldaDor
{
	/// <summary>
	/// プログラムのレジストリキーの読み込み (HKEY_CURRENT_USER\SOFTWARE\DRADEVIO\Font Management Utility).
	/// Absent values give the defaults.
	/// </summary>
	public class FdRegIO
	{
		public static readonly string RegistryKeyName = TeldaDor.Common.FntDLConst.INSTALLPATH_STRING;

		private FdRegIO()
		{
		}

		private static object GetValue(string name)
		{
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(RegistryKeyName, false))
			{
				return key == null ? null : key.GetValue(name);
			}
		}

		/// <summary>
		/// 表示言語 ("Language"; default: the user's UI language)
		/// </summary>
		public static string GetDisplayLang()
		{
			string lang = GetValue(TeldaDor.Common.FntDLConst.LANGUAGE_STRING) as string;
			// The invariant culture (no LANG set) names no language ("iv"): English then.
			System.Globalization.CultureInfo ui = System.Globalization.CultureInfo.CurrentUICulture;
			return string.IsNullOrEmpty(lang) ? (ui.Name.Length == 0 ? "en" : ui.TwoLetterISOLanguageName) : lang;
		}

		/// <summary>
		/// デバッグフラグ ("DbgFlags"; default 0)
		/// </summary>
		public static int GetDbgFlags()
		{
			object v = GetValue("DbgFlags");
			return v is int ? (int)v : 0;
		}

		/// <summary>
		/// インストールフォルダ ("InstallPath"; default: the program's folder), ending with a separator
		/// </summary>
		public static string GetIntallDir()
		{
			string dir = GetValue("InstallPath") as string;
			if (string.IsNullOrEmpty(dir))
				dir = AppDomain.CurrentDomain.BaseDirectory;
			if (!dir.EndsWith("\\") && !dir.EndsWith(Path.DirectorySeparatorChar.ToString()))
				dir += "\\";
			return dir;
		}
	}
}

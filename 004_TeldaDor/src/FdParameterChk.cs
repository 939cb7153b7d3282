using System;

namespace TeldaDor
{
	/// <summary>
	/// 入力値のチェック
	/// </summary>
	public class FdParameterChk
	{
		private FdParameterChk()
		{
		}

		/// <summary>
		/// The whole text consists of the characters of the pattern
		/// </summary>
		public static bool StringCheck(string text, string pattern)
		{
			return System.Text.RegularExpressions.Regex.IsMatch(text == null ? "" : text, "^(?:" + pattern + ")$");
		}

		/// <summary>
		/// A decimal number in min..max
		/// </summary>
		public static bool IsMinMaxDecimal(string text, string min, string max)
		{
			long n;
			if (text == null || !long.TryParse(text, System.Globalization.NumberStyles.None, null, out n))
				return false;
			return long.Parse(min) <= n && n <= long.Parse(max);
		}
	}
}

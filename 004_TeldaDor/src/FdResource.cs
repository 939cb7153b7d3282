/*
 * Looks up display strings in the FdResource resources through a single ResourceManager, created
 * on first use if Initialize has not been called. The other methods map enums, numbers and flags
 * to those strings, with a single space for empty cells. ResourceSetting applies texts and
 * tooltips to a whole control tree. The font and log list views take their column titles and
 * widths from the header arrays.
 */
using System;
using System.Resources;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 文字列リソース (FdResource.resx, in the UI culture set before Initialize)
	/// </summary>
	public class FdResource
	{
		private static ResourceManager rm;

		private FdResource()
		{
		}

		public static void Initialize()
		{
			// Resources are found by the class's full name in its own assembly. Calling it again
			// replaces the manager.
			rm = new ResourceManager(typeof(FdResource).FullName, typeof(FdResource).Assembly);
		}

		/// <summary>
		/// The string of key, null when there is none
		/// </summary>
		public static string GetString(string key)
		{
			if (rm == null)
				Initialize();
			// ResourceManager.GetString uses the current UI culture at each call and returns null
			// for a key it does not have.
			return rm.GetString(key);
		}

		/// <summary>
		/// コントロールのテキストとツールチップ: the keys "typeName.ControlName" and
		/// "typeName.ControlName.ToolTip" where the table has them; the others keep their text.
		/// </summary>
		public static void ResourceSetting(Control.ControlCollection controls, ToolTip toolTip, string typeName)
		{
			foreach (Control c in controls)
			{
				// For typeName "MainForm" and a control named "btnOk", the keys are
				// "MainForm.btnOk" and "MainForm.btnOk.ToolTip".
				string text = GetString(typeName + "." + c.Name);
				if (text != null)
					c.Text = text;
				string tip = GetString(typeName + "." + c.Name + ".ToolTip");
				if (tip != null && toolTip != null)
					toolTip.SetToolTip(c, tip);
				// Nested controls keep the form's typeName rather than their parent's name, so
				// every control in the form shares one key prefix.
				ResourceSetting(c.Controls, toolTip, typeName);
			}
		}

		public static string GetPDLTypeToString(FdPdlType pdlType)
		{
			switch (pdlType)
			{
				case FdPdlType.PCL5: return GetString("TeldaDor_String_MNPCL");
				case FdPdlType.PS: return GetString("TeldaDor_String_MNPostScript");
				// Unknown, and the names that share its value, show as a single-space cell.
				default: return GetListViewSpaceChar();
			}
		}

		public static string GetFileTypeToString(FdFileType fileType)
		{
			switch (fileType)
			{
				case FdFileType.Font: return GetString("TeldaDor_String_MNFont");
				case FdFileType.Macro: return GetString("TeldaDor_String_MNForm");
				default: return GetListViewSpaceChar();
			}
		}

		public static string GetSourceToString(FdSource source)
		{
			switch (source)
			{
				case FdSource.Ram: return GetString("TeldaDor_String_MNRAM");
				case FdSource.Hdd: return GetString("TeldaDor_String_MNHDD");
				case FdSource.Internal: return GetString("TeldaDor_String_MNInternal");
				default: return GetListViewSpaceChar();
			}
		}

		/// <summary>
		/// 空欄の表示
		/// </summary>
		public static string GetListViewSpaceChar()
		{
			return " ";
		}

		public static string GetCSVDelimiterChar()
		{
			return ",";
		}

		public static string GetCRAndLFString()
		{
			return "\r\n";
		}

		public static string GetPitchToString(double pitch, bool scalable)
		{
			// A scalable font has no fixed pitch, so the cell is blank. Otherwise the value has
			// two decimals, so 10 gives "10.00", with the current culture's decimal separator.
			return scalable ? GetListViewSpaceChar() : pitch.ToString("0.00");
		}

		public static string GetHeightToString(double height, bool scalable)
		{
			return scalable ? GetListViewSpaceChar() : height.ToString("0.00");
		}

		public static string GetOrientationToString(int orientation)
		{
			// 0 gives portrait, and any other value gives landscape.
			return GetString(orientation == 0 ? "TeldaDor_String_MNPortrait" : "TeldaDor_String_MNLandscape");
		}

		public static string GetWeightToString(int weight)
		{
			return weight.ToString();
		}

		/// <summary>
		/// フォント一覧の見出し: PDL, type, destination, name, ID (+ pitch, height, orientation,
		/// weight for the PCL font metrics)
		/// </summary>
		public static string[] GetHeaderStringArrayOfFontListView(bool bMetrics)
		{
			// There is no "04" suffix in either array. This gives nine titles with metrics and
			// five without.
			string[] keys = bMetrics
				? new string[] { "01", "02", "03", "05", "06", "07", "08", "09", "10" }
				: new string[] { "01", "02", "03", "05", "06" };
			string[] header = new string[keys.Length];
			for (int i = 0; i < keys.Length; i++)
				header[i] = GetString("TeldaDor_String_MNFontLVHeader" + keys[i]);
			return header;
		}

		public static int[] GetHeaderIntArrayOfFontListView(bool bMetrics)
		{
			// Widths are in the same order as the title arrays. The name column narrows from 280
			// to 220 when the four metric columns are added.
			return bMetrics
				? new int[] { 80, 60, 60, 220, 60, 60, 60, 80, 60 }
				: new int[] { 80, 60, 60, 280, 60 };
		}

		/// <summary>
		/// ログの見出し: time, result, operation, PDL, type, ID, name, ID, destination, details
		/// </summary>
		public static string[] GetHeaderStringArrayOfLogListView()
		{
			// Ten titles, reusing the font list's column titles for the font fields.
			return new string[] {
				GetString("TeldaDor_String_LogLVHeaderTime"), GetString("TeldaDor_String_LogLVHeaderResult"),
				GetString("TeldaDor_String_LogLVHeaderOperation"), GetString("TeldaDor_String_MNFontLVHeader01"),
				GetString("TeldaDor_String_MNFontLVHeader02"), GetString("TeldaDor_String_MNFontLVHeader06"),
				GetString("TeldaDor_String_MNFontLVHeader05"), GetString("TeldaDor_String_MNFontLVHeader06"),
				GetString("TeldaDor_String_MNFontLVHeader03"), GetString("TeldaDor_String_LogLVHeaderDetail") };
		}

		public static string GetResultToString(FdResult result)
		{
			return GetString(result == FdResult.Success ? "TeldaDor_String_LogSuccess" : "TeldaDor_String_LogError");
		}

		public static string GetResultDetailToString(FdResult result)
		{
			// A successful entry gets an empty detail cell, and an error repeats the result
			// column's error text.
			return result == FdResult.Success ? "" : GetString("TeldaDor_String_LogError");
		}

		/// <summary>
		/// 0: add, otherwise delete
		/// </summary>
		public static string GetOperationTypeToString(int operationType)
		{
			return GetString(operationType == 0 ? "TeldaDor_String_LogAdd" : "TeldaDor_String_LogDelete");
		}
	}
}

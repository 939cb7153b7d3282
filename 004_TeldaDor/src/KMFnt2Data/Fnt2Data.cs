using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace KMFnt2Data
{
	/// <summary>
	/// Font file formats. The callers name each format several ways (FdComFunc, FontSettingForm,
	/// MainForm, AddFontForm, the plug-in); the names of one format share its value, in the order
	/// of the warnings FSWarningMsg5..8 each caller shows for it.
	/// </summary>
	public enum eFileFormat
	{
		INVALID_FILE_FORMAT = 0,
		PCL_FONT = 1,
		PCL5_FONT = PCL_FONT, PCLFont = PCL_FONT, PCLFONT_FDL = PCL_FONT, PCL5fontPxl = PCL_FONT,
		PCL_FORM = 2,
		PCL5_MACRO = PCL_FORM, PCLMacro = PCL_FORM, PCLMACRO_FDL = PCL_FORM, PCL5fontScl = PCL_FORM,
		POST_SCRIPT_FONT = 3,
		PS_FONT = POST_SCRIPT_FONT, UFST5PCLFont = POST_SCRIPT_FONT, PSFONT_FDL = POST_SCRIPT_FONT, PCL5macro = POST_SCRIPT_FONT,
		POST_SCRIPT_FORM = 4,
		PS_MACRO = POST_SCRIPT_FORM, PSUFST4Font = POST_SCRIPT_FORM, PSMACRO_FDL = POST_SCRIPT_FORM, PostscriptForm = POST_SCRIPT_FORM
	}

	/// <summary>
	/// Font file analysis: the format of a font/form file by its content, and the ID it sets.
	///   PCL soft font: a font header command (ESC ) s # W); its ID from ESC * c # D.
	///   PCL macro: a start-of-macro command (ESC &amp; f 0 X); its ID from ESC &amp; f # Y.
	///   PostScript font: begins with %!PS-AdobeFont, %!FontType1 or %!PS-TrueTypeFont (PFB too).
	///   PostScript form: any other PostScript file (begins with %!).
	/// </summary>
	public class Fnt2Data
	{
		private static readonly Regex pclFontHeader = new Regex(@"\x1B\)s\d+W");
		private static readonly Regex pclMacroStart = new Regex(@"\x1B&f(?:\d+[a-z])*0X");
		private static readonly Regex pclFontId = new Regex(@"\x1B\*c(\d+)D");
		private static readonly Regex pclMacroId = new Regex(@"\x1B&f(\d+)[yY]");

		/// <summary>
		/// The file's bytes as one char each, or null when it cannot be read
		/// </summary>
		private static string ReadContent(string path)
		{
			try
			{
				return Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(path));
			}
			catch
			{
				return null;
			}
		}

		private static bool IsPostScriptFont(string head)
		{
			return head.Contains("%!PS-AdobeFont") || head.Contains("%!FontType1") || head.Contains("%!PS-TrueTypeFont");
		}

		public bool IsFileFormat(string path, eFileFormat format)
		{
			string s = ReadContent(path);
			if (string.IsNullOrEmpty(s))
				return false;
			string head = s.Substring(0, Math.Min(s.Length, 1024));
			switch (format)
			{
				case eFileFormat.PCL_FONT:
					return pclFontHeader.IsMatch(s);
				case eFileFormat.PCL_FORM:
					return pclMacroStart.IsMatch(s);
				case eFileFormat.POST_SCRIPT_FONT:
					return IsPostScriptFont(head);
				case eFileFormat.POST_SCRIPT_FORM:
					return head.StartsWith("%!", StringComparison.Ordinal) && !IsPostScriptFont(head);
				default:
					return false;
			}
		}

		/// <summary>
		/// The font ID (or else the macro ID) the file sets, -1 when it sets none or cannot be
		/// read. peerless (1 for a Peerless PCL controller) does not change where the ID is.
		/// </summary>
		public long GetIDFromFile(string path, int peerless)
		{
			string s = ReadContent(path);
			if (s == null)
				return -1;
			Match m = pclFontId.Match(s);
			if (!m.Success)
				m = pclMacroId.Match(s);
			long id;
			if (!m.Success || !long.TryParse(m.Groups[1].Value, out id))
				return -1;
			return id;
		}
	}
}

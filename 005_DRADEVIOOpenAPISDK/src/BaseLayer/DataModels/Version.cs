/*
 * Models protocol versions as values that do not change after construction. Version holds a short
 * major and minor and prints them as "major.minor"; ExVersion adds optional extension text after a
 * space. FunctionVersion carries integer major, minor and revision plus an optional extension, and
 * Parse reads back the dotted form that ToStringFull writes.
 */
namespace DRADEVIO.OpenAPISDK.BaseLayer.DataModels
{
	/// <summary>
	/// OpenAPI のバージョン
	/// </summary>
	public class Version
	{
		private short m_Major;
		private short m_Minor;

		public Version(short major, short minor)
		{
			m_Major = major;
			m_Minor = minor;
		}

		public short Major
		{
			get { return m_Major; }
		}

		public short Minor
		{
			get { return m_Minor; }
		}

		public override string ToString()
		{
			return m_Major + "." + m_Minor;
		}
	}

	/// <summary>
	/// アプリケーションが指定する OpenAPI のバージョン（拡張情報付き）
	/// </summary>
	public class ExVersion : Version
	{
		private string m_Extension;

		public ExVersion(short major, short minor, string extension) : base(major, minor)
		{
			m_Extension = extension;
		}

		public override string ToString()
		{
			// With extension "x" this gives "1.3 x", and with a null extension just "1.3".
			return base.ToString() + (m_Extension == null ? "" : " " + m_Extension);
		}
	}

	/// <summary>
	/// 拡張 OpenAPI（ExtOpenAPI）の処理バージョン
	/// </summary>
	public class FunctionVersion
	{
		private int m_Major;
		private int m_Minor;
		private int m_Revision;
		private string m_Extension;

		public FunctionVersion(int major, int minor, int revision, string extension)
		{
			m_Major = major;
			m_Minor = minor;
			m_Revision = revision;
			m_Extension = extension;
		}

		public int Major { get { return m_Major; } }
		public int Minor { get { return m_Minor; } }
		public int Revision { get { return m_Revision; } }

		/// <summary>
		/// "1.3.3" の形式
		/// </summary>
		public string ToStringFull()
		{
			// Unlike ExVersion, the extension follows a dot, so extension "b" gives "1.3.3.b".
			return m_Major + "." + m_Minor + "." + m_Revision + (m_Extension == null ? "" : "." + m_Extension);
		}

		/// <summary>
		/// ToStringFull の形式から作る。形式が違えば null。
		/// </summary>
		public static FunctionVersion Parse(string text)
		{
			// Splitting into at most four parts keeps every dot after the third inside the
			// extension, so "1.3.3.a.b" gives revision 3 and extension "a.b". Null text becomes an
			// empty array and fails the check below.
			string[] p = text == null ? new string[0] : text.Split(new char[] { '.' }, 4);
			int major, minor, revision;
			// Fewer than three parts, or a non-integer among the first three as in "1.3" or
			// "1.x.3", returns null instead of throwing.
			if (p.Length < 3 || !int.TryParse(p[0], out major) || !int.TryParse(p[1], out minor) || !int.TryParse(p[2], out revision))
			{
				return null;
			}
			return new FunctionVersion(major, minor, revision, p.Length > 3 ? p[3] : null);
		}

		public override string ToString()
		{
			return ToStringFull();
		}
	}
}

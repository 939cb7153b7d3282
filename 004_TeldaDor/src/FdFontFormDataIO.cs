using System;
using System.Collections;
using System.IO;
using System.Text;

namespace TeldaDor
{
	/// <summary>
	/// フォント／フォームのリストファイル. UTF-8 text, one entry a line, tab-separated:
	/// PDL (PCL5, PS), file type (Font, Macro), destination (Ram, Hdd, Internal), ID, file name.
	/// Export writes the entries waiting to be added (ExecFlags Adding).
	/// </summary>
	public class FdFontFormDataIO
	{
		/// <summary>
		/// Reads the entries into list: flagged Adding for the add lists, with no flag for the
		/// delete list (forDelete). 1 (FdResult.Success), or 0 when the file cannot be read or a
		/// line is not an entry (list is then unchanged).
		/// </summary>
		public int Import(string fileName, bool forDelete, ref ArrayList list)
		{
			try
			{
				ArrayList read = new ArrayList();
				foreach (string line in File.ReadAllLines(fileName, Encoding.UTF8))
				{
					if (line.Length == 0)
						continue;
					string[] f = line.Split('\t');
					int id;
					if (f.Length != 5 || !int.TryParse(f[3], out id) || f[4].Length == 0)
						return (int)FdResult.Error;
					FdDevFontInfo info = new FdDevFontInfo();
					info.PdlType = (FdPdlType)ParseName(typeof(FdPdlType), f[0]);
					info.FileType = (FdFileType)ParseName(typeof(FdFileType), f[1]);
					info.Source = (FdSource)ParseName(typeof(FdSource), f[2]);
					info.Id = id;
					info.Name = f[4];
					info.ExecFlags = forDelete ? FdExecFlags.None : FdExecFlags.Adding;
					read.Add(info);
				}
				list.AddRange(read);
				return (int)FdResult.Success;
			}
			catch
			{
				return (int)FdResult.Error;
			}
		}

		/// <summary>
		/// An enum member by name; anything else throws
		/// </summary>
		private static object ParseName(Type t, string s)
		{
			if (!Enum.IsDefined(t, s))
				throw new FormatException(s);
			return Enum.Parse(t, s);
		}

		/// <summary>
		/// 1 (FdResult.Success), or 0 when the file cannot be written
		/// </summary>
		public int Export(string fileName, ArrayList list)
		{
			try
			{
				StringBuilder sb = new StringBuilder();
				foreach (FdDevFontInfo f in list)
				{
					if ((f.ExecFlags & FdExecFlags.Adding) == 0)
						continue;
					sb.Append(f.PdlType).Append('\t').Append(f.FileType).Append('\t').Append(f.Source).Append('\t')
						.Append(f.Id).Append('\t').Append(f.Name).Append("\r\n");
				}
				File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(false));
				return (int)FdResult.Success;
			}
			catch
			{
				return (int)FdResult.Error;
			}
		}
	}
}

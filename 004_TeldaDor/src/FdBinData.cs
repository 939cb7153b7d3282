using System;
using System.Collections;
using Microsoft.Win32;

namespace TeldaDor
{
	/// <summary>
	/// 保存データ (FdInfo.BinData): the registered devices, search settings, PCL forms and
	/// default passwords as one blob (FdBinDataHeader + FdBinData* records, FdFileIO),
	/// encrypted with FdEncript.EncryptAES and kept in the program's registry key as the
	/// values BinData1..N of at most 255 bytes each.
	/// </summary>
	public class FdBinData
	{
		private const int BINBUF_SIZE = 255;
		private const string binKey = "BinData";

		public string FmuVersion = "2.0.0";
		public ArrayList RegDevList = new ArrayList();		// FdBinDataRegDev
		public ArrayList SrchSettingList = new ArrayList();	// FdBinDataSrchSetting
		public ArrayList PclFormList = new ArrayList();		// FdBinDataPclForm
		public FdBinDataDefault Default = new FdBinDataDefault();

		private FdInfo fdInfo;

		public FdBinData(FdInfo f)
		{
			fdInfo = f;
		}

		/// <summary>
		/// Reads the saved data and the default passwords at the start. Every save goes to the
		/// registry (SetFdDataToBinRegistryKey), so the start reads what was saved there; no bin
		/// file is read.
		/// </summary>
		public void GetFdDataToBinFile()
		{
			GetBinRegistryKeyToFdData();
			fdInfo.BinDataToDefaultInfo();
		}

		/// <summary>
		/// レジストリから読み込む. Nothing saved leaves the lists empty.
		/// </summary>
		public void GetBinRegistryKeyToFdData()
		{
			RegDevList.Clear();
			SrchSettingList.Clear();
			PclFormList.Clear();
			Default = new FdBinDataDefault();

			byte[] bt;
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(FdRegIO.RegistryKeyName, false))
			{
				if (key == null || key.GetValue(binKey + "1") == null)
					return;
				System.IO.MemoryStream ms = new System.IO.MemoryStream();
				for (int i = 1; key.GetValue(binKey + i) != null; i++)
				{
					byte[] part = (byte[])key.GetValue(binKey + i);
					ms.Write(part, 0, part.Length);
				}
				bt = FdEncript.DecryptAES(ms.ToArray());
			}

			FdBinDataHeader header = new FdBinDataHeader();
			header.GetBinDataHeader(bt);

			int offset = header.RegDevOffset;
			FmuVersion = FdFileIO.GetStringFromByte(ref offset, bt);
			int count = FdFileIO.GetInt32FromByte(ref offset, bt);
			for (int i = 0; i < count; i++)
			{
				FdBinDataRegDev rd = new FdBinDataRegDev();
				rd.GetBinDataRegDev(ref offset, bt);
				RegDevList.Add(rd);
			}

			offset = header.SearchOffset;
			count = FdFileIO.GetInt32FromByte(ref offset, bt);
			for (int i = 0; i < count; i++)
			{
				FdBinDataSrchSetting ss = new FdBinDataSrchSetting();
				ss.GetBinDataSearchSetting(ref offset, bt);
				SrchSettingList.Add(ss);
			}

			offset = header.PclFormOffset;
			count = FdFileIO.GetInt32FromByte(ref offset, bt);
			for (int i = 0; i < count; i++)
			{
				FdBinDataPclForm pf = new FdBinDataPclForm();
				pf.GetBinDataPclForm(ref offset, bt);
				PclFormList.Add(pf);
			}
			Default.GetBinDataDefault(ref offset, bt);
		}

		/// <summary>
		/// レジストリに書き込む. The old BinData values are replaced.
		/// </summary>
		public void SetFdDataToBinRegistryKey()
		{
			FdBinDataHeader header = new FdBinDataHeader();
			int length = FdBinDataHeader.HeaderLength + FdFileIO.GetStringLength(FmuVersion) + 4;
			foreach (FdBinDataRegDev rd in RegDevList)
				length += rd.GetBinDataRegDevLength();
			header.SearchOffset = length;
			length += 4;
			foreach (FdBinDataSrchSetting ss in SrchSettingList)
				length += ss.GetBinDataSearchSettingLength();
			header.PclFormOffset = length;
			length += 4;
			foreach (FdBinDataPclForm pf in PclFormList)
				length += pf.BinDataPclFormLength();
			length += Default.BinDataDefaultLength();

			byte[] bt = new byte[length];
			int offset = 0;
			header.SetBinDataHeader(ref offset, ref bt);
			FdFileIO.SetStringToByte(ref offset, ref bt, FmuVersion);
			FdFileIO.SetInt32ToByte(ref offset, ref bt, RegDevList.Count);
			foreach (FdBinDataRegDev rd in RegDevList)
				rd.SetBinDataRegDev(ref offset, ref bt);
			FdFileIO.SetInt32ToByte(ref offset, ref bt, SrchSettingList.Count);
			foreach (FdBinDataSrchSetting ss in SrchSettingList)
				ss.SetBinDataSearchSetting(ref offset, ref bt);
			FdFileIO.SetInt32ToByte(ref offset, ref bt, PclFormList.Count);
			foreach (FdBinDataPclForm pf in PclFormList)
				pf.SetBinDataPclForm(ref offset, ref bt);
			Default.SetBinDataDefault(ref offset, ref bt);

			byte[] enc = FdEncript.EncryptAES(bt);
			using (RegistryKey key = Registry.CurrentUser.CreateSubKey(FdRegIO.RegistryKeyName))
			{
				foreach (string name in key.GetValueNames())
				{
					if (name.StartsWith(binKey, StringComparison.Ordinal))
						key.DeleteValue(name);
				}
				for (int i = 0; i * BINBUF_SIZE < enc.Length; i++)
				{
					byte[] part = new byte[Math.Min(BINBUF_SIZE, enc.Length - i * BINBUF_SIZE)];
					Array.Copy(enc, i * BINBUF_SIZE, part, 0, part.Length);
					key.SetValue(binKey + (i + 1), part, RegistryValueKind.Binary);
				}
			}
		}
	}
}

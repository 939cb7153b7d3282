/*
 * Keeps the program's working state as lists: registered and found devices, font entries, search
 * ranges, logs and the default passwords. It also owns one FdBinData, which holds the saved form.
 * The BinDataTo* methods rebuild the lists from the saved data, and DevInfoListToBinData and
 * DefaultInfoToBinData write the lists back. Device state is carried in the Attribute bit masks,
 * and font state in ExecFlags. Most lookups scan the lists in order and return the first match.
 */
using System;
using System.Collections;

namespace TeldaDor
{
	/// <summary>
	/// フォントダウンロードの情報 (MainForm.fdInfo). Partial: the device SDK handles
	/// (cls_lSDKv2, m3_ISDKv2) are added beside it by the SDK layer.
	/// </summary>
	public partial class FdInfo
	{
		/// <summary>
		/// Bit 2 marks the device in use. The registered mask is 1 | 8 = 9, so either the new bit
		/// or the existing bit makes a device registered.
		/// </summary>
		private const uint ATTR_CURRENT = (uint)FdDevInfo.eAttribute.laManualAdd;
		private const uint ATTR_REGISTERED = (uint)(FdDevInfo.eAttribute.laNew | FdDevInfo.eAttribute.laExist);
		private const uint ATTR_DELETE = (uint)FdDevInfo.eAttribute.laDelete;

		private ArrayList devInfoList = new ArrayList();		// FdDevInfo
		private ArrayList devFontInfoList = new ArrayList();	// FdDevFontInfo: current device and its pending adds
		private ArrayList devFontInfoList2 = new ArrayList();	// FdDevFontInfo: collective add
		private ArrayList devFontInfoList3 = new ArrayList();	// FdDevFontInfo: collective delete
		private ArrayList srchDevInfoList = new ArrayList();	// FdDevInfo: search results
		private ArrayList devSrchInfoList = new ArrayList();	// FdDevSrchInfo
		private ArrayList devLogInfoList = new ArrayList();		// FdDevLogInfo
		private FdDefaultInfo defaultInfo = new FdDefaultInfo();
		/// <summary>
		/// Created once in the constructor with this object and exposed without a setter, so the
		/// same FdBinData lasts as long as this FdInfo.
		/// </summary>
		private FdBinData binData;

		public FdInfo()
		{
			binData = new FdBinData(this);
		}

		public ArrayList DevInfoList { get { return devInfoList; } set { devInfoList = value; } }
		public ArrayList DevFontInfoList { get { return devFontInfoList; } set { devFontInfoList = value; } }
		public ArrayList DevFontInfoList2 { get { return devFontInfoList2; } set { devFontInfoList2 = value; } }
		public ArrayList DevFontInfoList3 { get { return devFontInfoList3; } set { devFontInfoList3 = value; } }
		public ArrayList SrchDevInfoList { get { return srchDevInfoList; } set { srchDevInfoList = value; } }
		public ArrayList DevSrchInfoList { get { return devSrchInfoList; } set { devSrchInfoList = value; } }
		public ArrayList DevLogInfoList { get { return devLogInfoList; } set { devLogInfoList = value; } }
		public FdDefaultInfo DefaultInfo { get { return defaultInfo; } set { defaultInfo = value; } }
		public FdBinData BinData { get { return binData; } }

		#region 機器
		/// <summary>
		/// 接続中の機器 (the entry with Attribute bit 2), or null
		/// </summary>
		public FdDevInfo GetCurConDevInfo()
		{
			foreach (FdDevInfo d in devInfoList)
			{
				// If several entries carry bit 2, the first in list order is returned.
				if ((d.Attribute & ATTR_CURRENT) != 0)
					return d;
			}
			return null;
		}

		public void ClearCurConDevInfo()
		{
			// Only bit 2 is cleared, on every entry. For example, 10 (2 | 8) becomes 8.
			foreach (FdDevInfo d in devInfoList)
				d.Attribute &= ~ATTR_CURRENT;
		}

		/// <summary>
		/// 登録機器数 (registered and not marked for deletion)
		/// </summary>
		public int CountRegDevInfo()
		{
			int n = 0;
			foreach (FdDevInfo d in devInfoList)
			{
				if (IsRegistered(d))
					n++;
			}
			return n;
		}

		private static bool IsRegistered(FdDevInfo d)
		{
			// Attribute 9 counts as registered. 24 (8 | 16) does not, because of the delete bit. 4
			// alone, a device picked from a search, does not either.
			return (d.Attribute & ATTR_REGISTERED) != 0 && (d.Attribute & ATTR_DELETE) == 0;
		}

		/// <summary>
		/// 削除対象の機器をリストから除く
		/// </summary>
		public void ClearRegDevInfoDEL()
		{
			// Walks from the end so that RemoveAt does not shift the entries still to be visited.
			for (int i = devInfoList.Count - 1; i >= 0; i--)
			{
				if ((((FdDevInfo)devInfoList[i]).Attribute & ATTR_DELETE) != 0)
					devInfoList.RemoveAt(i);
			}
		}

		public void ClearDiscoveryingDevInfo()
		{
			srchDevInfoList.Clear();
		}

		public void SetAttributeWithIpAddress(string ipAddress, uint attribute)
		{
			foreach (FdDevInfo d in devInfoList)
			{
				// The comparison is exact and case-sensitive. A null ipAddress matches every entry
				// whose IpAddress is null, and each match gets the bits ORed in.
				if (d.IpAddress == ipAddress)
					d.Attribute |= attribute;
			}
		}

		/// <summary>
		/// IPアドレスで機器を探す (bRegistered: registered entries only)
		/// </summary>
		public FdDevInfo GetDevInfoWithIpAddress(string ipAddress, bool bRegistered)
		{
			foreach (FdDevInfo d in devInfoList)
			{
				// The registered test here does not look at the delete bit, so an entry marked for
				// deletion can still be returned.
				if (d.IpAddress == ipAddress && (!bRegistered || (d.Attribute & ATTR_REGISTERED) != 0))
					return d;
			}
			return null;
		}

		public FdDevInfo GetDevInfoWithDnsName(string dnsName, bool bRegistered)
		{
			foreach (FdDevInfo d in devInfoList)
			{
				// The name is compared ignoring case, and entries without a DNS name are skipped.
				if (d.DnsName != null && string.Compare(d.DnsName, dnsName, true) == 0
					&& (!bRegistered || (d.Attribute & ATTR_REGISTERED) != 0))
					return d;
			}
			return null;
		}
		#endregion

		#region フォント
		/// <summary>
		/// IDが機器にあるか (a PCL entry of the device, not a pending one)
		/// </summary>
		public bool ExistFontID(int id, FdFileType fileType)
		{
			foreach (FdDevFontInfo f in devFontInfoList)
			{
				// Math.Abs lets an automatically given negative ID match its positive value, so -5
				// is found for 5. Entries still waiting to be added or already deleted are not
				// counted as being on the device.
				if (f.PdlType == FdPdlType.PCL5 && f.FileType == fileType && Math.Abs(f.Id) == id
					&& (f.ExecFlags & (FdExecFlags.Adding | FdExecFlags.Deleted)) == 0)
					return true;
			}
			return false;
		}

		/// <summary>
		/// IDが追加待ちのリストにあるか (the pending entries of the add list or of the collective
		/// add list). bConfirm: the entry being checked is not in the list yet, so any match
		/// counts; otherwise the entry itself is in the list and a second one counts.
		/// </summary>
		public bool ExistLstFontID(int id, FdFileType fileType, bool bConfirm)
		{
			// With bConfirm, a count of 1 is enough. Without it, a count of 2 is needed in one
			// list, because the checked entry counts itself. Each list is tested on its own, so
			// one pending match in each list, without bConfirm, gives false.
			int limit = bConfirm ? 0 : 1;
			return CountPendingId(devFontInfoList, id, fileType) > limit || CountPendingId(devFontInfoList2, id, fileType) > limit;
		}

		private static int CountPendingId(ArrayList list, int id, FdFileType fileType)
		{
			int n = 0;
			foreach (FdDevFontInfo f in list)
			{
				if (f.PdlType == FdPdlType.PCL5 && f.FileType == fileType && Math.Abs(f.Id) == id
					&& (f.ExecFlags & FdExecFlags.Adding) != 0)
					n++;
			}
			return n;
		}

		/// <summary>
		/// 未使用の次のID (1 and up; IDs of the device and of the pending entries are in use)
		/// </summary>
		public int GetNextFontID()
		{
			int id = 1;
			// The search starts at 1 and scans both lists for every candidate, matching PCL5
			// entries of any file type and any ExecFlags. If 1 to 32766 are all taken, the loop
			// stops and 32767 is returned.
			while (id < short.MaxValue && (IsIdInList(devFontInfoList, id) || IsIdInList(devFontInfoList2, id)))
				id++;
			return id;
		}

		private static bool IsIdInList(ArrayList list, int id)
		{
			foreach (FdDevFontInfo f in list)
			{
				if (f.PdlType == FdPdlType.PCL5 && Math.Abs(f.Id) == id)
					return true;
			}
			return false;
		}

		/// <summary>
		/// 追加待ちのフォントをリストから除く
		/// </summary>
		public void ClearDwonloadingFont()
		{
			for (int i = devFontInfoList.Count - 1; i >= 0; i--)
			{
				// Only the current device's list is pruned, and the collective add list is left as
				// it is.
				if ((((FdDevFontInfo)devFontInfoList[i]).ExecFlags & FdExecFlags.Adding) != 0)
					devFontInfoList.RemoveAt(i);
			}
		}

		/// <summary>
		/// 削除待ちの印を外す
		/// </summary>
		public void ClearDeletingFont()
		{
			// Only the Deleting bit is removed. Deleted stays set, and the collective add list is
			// not touched.
			foreach (ArrayList list in new ArrayList[] { devFontInfoList, devFontInfoList3 })
			{
				foreach (FdDevFontInfo f in list)
					f.ExecFlags &= ~FdExecFlags.Deleting;
			}
		}
		#endregion

		#region 保存データ
		/// <summary>
		/// 保存データ → 機器リスト. The one conversion under both names.
		/// </summary>
		public void BinDataToDevInfoList()
		{
			BinDataToDevInfoList2();
		}

		public void BinDataToDevInfoList2()
		{
			// A new list object replaces the old one, so a list fetched earlier through
			// DevInfoList no longer changes. Every loaded device starts with only the existing bit
			// (8).
			devInfoList = new ArrayList();
			foreach (FdBinDataRegDev rd in binData.RegDevList)
			{
				FdDevInfo d = new FdDevInfo();
				d.Attribute = (uint)FdDevInfo.eAttribute.laExist;
				d.RegDevName = rd.RegDevName;
				// An empty address becomes null, so FindSameAddress and the IP lookups do not
				// match it against other empty addresses.
				d.IpAddress = NullIfEmpty(rd.IpAddress);
				d.DnsName = NullIfEmpty(rd.DnsName);
				d.ModelName = rd.ModelName;
				d.SysName = rd.SysName;
				d.MacAddress = rd.MacAddress;
				d.AdminPassword = rd.DevPassword;
				d.SaveAdminPwd = rd.SaveDevPwd;
				d.OpenApiLoginName = rd.OpenApiUserName;
				d.OpenApiPassword = rd.OpenApiPassword;
				d.OpenApiPortNum = rd.OpenApiPortNum;
				d.SaveOpenApiPwd = rd.SaveOpenApiPwd;
				devInfoList.Add(d);
			}
		}

		private static string NullIfEmpty(string s)
		{
			return string.IsNullOrEmpty(s) ? null : s;
		}

		public void BinDataToDevSrchInfo()
		{
			// Replaces the list in the same way, copying each saved field.
			devSrchInfoList = new ArrayList();
			foreach (FdBinDataSrchSetting ss in binData.SrchSettingList)
			{
				FdDevSrchInfo s = new FdDevSrchInfo();
				s.IPAddress = ss.IpAddress;
				s.SubnetMask = ss.SubnetMask;
				s.Snmpv1ComName = ss.Snmpv1ComName;
				s.Snmpv3UserName = ss.Snmpv3UserName;
				s.Snmpv3ContextName = ss.Snmpv3ContextName;
				s.SnmpPortNum = ss.SnmpPortNum;
				devSrchInfoList.Add(s);
			}
		}

		public void BinDataToDefaultInfo()
		{
			FdBinDataDefault b = binData.Default;
			// A fresh object, so an FdDefaultInfo taken before this call keeps its old values.
			defaultInfo = new FdDefaultInfo();
			defaultInfo.DefaultOnOff = b.DataDefaultChk;
			defaultInfo.AdminPassword = b.AdminPwd;
			defaultInfo.SaveAdminPwd = b.SaveAdminPwd;
			defaultInfo.OpenApiLoginName = b.OpenApiUserName;
			defaultInfo.OpenApiPassword = b.OpenApiPwd;
			defaultInfo.SaveOpenApiPwd = b.SaveOpenApiIdPwd;
		}

		/// <summary>
		/// 機器リスト(登録機器)と探索範囲 → 保存データ. Passwords are kept only where their
		/// save flag is set.
		/// </summary>
		public void DevInfoListToBinData()
		{
			// The saved device list is emptied first, then only registered devices not marked for
			// deletion are written back.
			binData.RegDevList.Clear();
			foreach (FdDevInfo d in devInfoList)
			{
				if (!IsRegistered(d))
					continue;
				FdBinDataRegDev rd = new FdBinDataRegDev();
				rd.RegDevName = d.RegDevName;
				rd.IpAddress = d.IpAddress;
				rd.DnsName = d.DnsName;
				rd.ModelName = d.ModelName;
				rd.SysName = d.SysName;
				rd.MacAddress = d.MacAddress;
				// When the save flag is off, the password is stored as null, while the flag itself
				// is still stored.
				rd.DevPassword = d.SaveAdminPwd ? d.AdminPassword : null;
				rd.SaveDevPwd = d.SaveAdminPwd;
				rd.OpenApiUserName = d.OpenApiLoginName;
				rd.OpenApiPassword = d.SaveOpenApiPwd ? d.OpenApiPassword : null;
				rd.OpenApiPortNum = d.OpenApiPortNum;
				rd.SaveOpenApiPwd = d.SaveOpenApiPwd;
				binData.RegDevList.Add(rd);
			}
			// Every search range is written, with no filter.
			binData.SrchSettingList.Clear();
			foreach (FdDevSrchInfo s in devSrchInfoList)
			{
				FdBinDataSrchSetting ss = new FdBinDataSrchSetting();
				ss.IpAddress = s.IPAddress;
				ss.SubnetMask = s.SubnetMask;
				ss.Snmpv1ComName = s.Snmpv1ComName;
				ss.Snmpv3UserName = s.Snmpv3UserName;
				ss.Snmpv3ContextName = s.Snmpv3ContextName;
				ss.SnmpPortNum = s.SnmpPortNum;
				binData.SrchSettingList.Add(ss);
			}
		}

		public void DefaultInfoToBinData()
		{
			FdDefaultInfo f = defaultInfo;
			// Passwords are stored only where their save flag is set, as for devices, and
			// DefaultOnOff is passed last.
			binData.Default = new FdBinDataDefault(f.SaveAdminPwd ? f.AdminPassword : null, f.SaveAdminPwd,
				f.OpenApiLoginName, f.SaveOpenApiPwd ? f.OpenApiPassword : null, f.SaveOpenApiPwd, f.DefaultOnOff);
		}
		#endregion
	}
}

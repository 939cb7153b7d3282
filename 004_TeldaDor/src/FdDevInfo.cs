using System;
using System.Collections;

namespace TeldaDor
{
	/// <summary>
	/// 機器情報. Partial: the device SDK's members (ModelId and the product mode tests) are
	/// added beside it by the SDK layer.
	/// </summary>
	public partial class FdDevInfo
	{
		/// <summary>
		/// Attribute のビット. The files also write the bits as literals, each with one meaning:
		/// 1 laNew, 2 laManualAdd (the device in use: the current device, or the one given on the
		/// command line), 4 picked from a search, 8 laExist, 16 laDelete, 128 device information
		/// read, and through MainForm.FDDBG_*: 256 confirmed for the collective job, 512 connected,
		/// 1024 logged in.
		/// </summary>
		public enum eAttribute : uint
		{
			laNew = 1,			// 登録済み(今回登録)
			laManualAdd = 2,	// 使用中の機器: not deletable
			laExist = 8,		// 登録済み(既存)
			laDelete = 16		// 削除対象
		}

		public uint Attribute;
		public string IpAddress;
		public string DnsName;
		public string RegDevName;
		public string MacAddress;
		public string ModelName;
		public string SysName;
		public string SysOid;
		public string GroupeName;
		public string AdminPassword;
		public bool SaveAdminPwd;
		public string OpenApiLoginName;
		public string OpenApiPassword;
		public int OpenApiPortNum = 80;
		public bool SaveOpenApiPwd;
		public int RawPortNumber = 9100;
		/// <summary>RAM / HDD installed (set from the device information)</summary>
		public bool InstalledRam;
		public bool InstalledHdd;

		private ArrayList openApiVerInfoList = new ArrayList();	// FdDevVerInfo
		private ArrayList pdlInfoList = new ArrayList();		// FdDevPdlInfo

		public FdDevInfo()
		{
		}

		/// <summary>
		/// 既定のパスワードで初期化する
		/// </summary>
		public FdDevInfo(FdDefaultInfo f) : this()
		{
			if (f != null && f.DefaultOnOff)
			{
				AdminPassword = f.AdminPassword;
				SaveAdminPwd = f.SaveAdminPwd;
				OpenApiLoginName = f.OpenApiLoginName;
				OpenApiPassword = f.OpenApiPassword;
				SaveOpenApiPwd = f.SaveOpenApiPwd;
			}
		}

		public bool IsInstalledRAM()
		{
			return InstalledRam;
		}

		public bool IsInstalledHdd()
		{
			return InstalledHdd;
		}

		/// <summary>
		/// 複製 (lists included)
		/// </summary>
		public FdDevInfo CopyTo()
		{
			FdDevInfo d = (FdDevInfo)MemberwiseClone();
			d.openApiVerInfoList = new ArrayList(openApiVerInfoList);
			d.pdlInfoList = new ArrayList(pdlInfoList);
			return d;
		}

		public ArrayList GetOpenApiVerInfoList()
		{
			return openApiVerInfoList;
		}

		public void AddOpenApiVerInfoList(int major, int minor)
		{
			openApiVerInfoList.Add(new FdDevVerInfo(major, minor));
		}

		public void ClearOpenApiVerInfoList()
		{
			openApiVerInfoList.Clear();
		}

		public void AddPdlInfoList(FdPdlType pdlType, FdCtrlType ctrlType)
		{
			pdlInfoList.Add(new FdDevPdlInfo(pdlType, ctrlType));
		}

		/// <summary>
		/// PDLの制御方式 (Unknown when the device did not report the PDL)
		/// </summary>
		public FdCtrlType GetPdlCtrlType(FdPdlType pdlType)
		{
			foreach (FdDevPdlInfo p in pdlInfoList)
			{
				if (p.PdlType == pdlType)
					return p.CtrlType;
			}
			return FdCtrlType.Unknown;
		}

		/// <summary>
		/// 同じアドレス(IPアドレスまたはDNS名)の機器がリストにあるか
		/// </summary>
		public bool IsAddressInList(ArrayList list)
		{
			return FindSameAddress(list) != null;
		}

		private FdDevInfo FindSameAddress(ArrayList list)
		{
			if (list == null)
				return null;
			foreach (FdDevInfo d in list)
			{
				if ((!string.IsNullOrEmpty(IpAddress) && d.IpAddress == IpAddress)
					|| (!string.IsNullOrEmpty(DnsName) && string.Compare(d.DnsName, DnsName, true) == 0))
					return d;
			}
			return null;
		}

		/// <summary>
		/// リストに追加する. A device already in the list (same address) keeps its registration
		/// and takes the model, system name and MAC address given here; another is appended as a
		/// new registration. Returns the list to keep.
		/// </summary>
		public ArrayList SetList(ArrayList list)
		{
			if (list == null)
				list = new ArrayList();
			FdDevInfo same = FindSameAddress(list);
			if (same != null)
			{
				if (ModelName != null) same.ModelName = ModelName;
				if (SysName != null) same.SysName = SysName;
				if (MacAddress != null) same.MacAddress = MacAddress;
			}
			else
			{
				FdDevInfo d = CopyTo();
				d.Attribute = (uint)eAttribute.laNew;
				list.Add(d);
			}
			return list;
		}
	}
}

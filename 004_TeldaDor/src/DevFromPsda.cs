/*
 * Turns the device manager's exported device hashtables into FdDevInfo entries. It hands them to
 * SearchDeviceForm as its device list, along with the data passed through.
 */
using System;
using System.Collections;
using DRADEVIO.bt.Library.Device;

namespace TeldaDor
{
	/// <summary>
	/// デバイスマネージャーの機器から登録する機器を選ぶ: the devices that the device manager exports
	/// (part 002, DeviceListExporter), with their OpenAPI and administrator settings.
	/// </summary>
	public class DevFromPsda : SearchDeviceForm
	{
		/// <summary>
		/// ToDevInfoList is static because it runs while the base constructor's arguments are
		/// built, before this instance exists.
		/// </summary>
		public DevFromPsda(FdInfo f, ArrayList arDevInfoList, HashtableCollection hLst) : base(f, arDevInfoList, ToDevInfoList(hLst))
		{
		}

		private static ArrayList ToDevInfoList(HashtableCollection hLst)
		{
			ArrayList list = new ArrayList();
			// A null collection gives an empty list.
			if (hLst == null)
				return list;
			foreach (Hashtable h in hLst)
			{
				FdDevInfo d = new FdDevInfo();
				string host = h["HostAddress"] as string;
				if (FdArgParser.IsIpAddress(host))
					d.IpAddress = host;
				else
					d.DnsName = host;
				d.ModelName = h["ModelName"] as string;
				d.RegDevName = h["RegistrationName"] as string;
				d.MacAddress = h["MacAddress"] as string;
				d.SysName = h["sysName"] as string;
				d.OpenApiLoginName = h["OpenApiLoginName"] as string;
				d.OpenApiPassword = h["OpenApiPassword"] as string;
				d.SaveOpenApiPwd = Convert.ToBoolean(h["IsOpenApiPasswordSaved"]);
				// A missing port key keeps FdDevInfo's own default port; a missing boolean key
				// converts to false.
				d.OpenApiPortNum = Convert.ToInt32(h["OpenApiPort"] ?? d.OpenApiPortNum);
				d.AdminPassword = h["AdministratorPassword"] as string;
				d.SaveAdminPwd = Convert.ToBoolean(h["IsAdminPasswordSaved"]);
				list.Add(d);
			}
			return list;
		}
	}
}

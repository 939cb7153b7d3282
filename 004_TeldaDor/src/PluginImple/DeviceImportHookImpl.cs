/*
 * Device-import hook that recovers devices saved in the registry by an older version of the
 * utility. Init must run first, because it stores the seed Bean from which every imported device
 * Bean is obtained. GetOldVersionDeviceList checks the utility's HKLM key for values whose names
 * start with BinData. If any exist, ReadOldData joins them into one buffer, decrypts it with
 * FdEncript.DecryptAES, parses its sections into the instance lists and turns each
 * registered-device record into a Bean. NotifyRegisteredDevice takes no action and reports
 * success.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using TeldaDor;

using Microsoft.Win32;

namespace TeldaDor.PluginImple
{
	/// <summary>
	/// Device Operation to Register KIP Device Inforamtion as Old Version
	/// </summary>
	internal class DeviceImportHookImpl : IDeviceImportHook
	{
		/// <summary>
		/// Size of every BinData chunk except the last, which may be shorter; reassembly depends on
		/// this.
		/// </summary>
		private const int BINBUF_SIZE = 255;
		private static readonly string binKey = "BinData";

		private Bean m_AppContext;
		private Bean m_NewDeviceSeed;
		private string m_PluginFolder = "";
		private ArrayList regDevBinDataAList = new ArrayList();
		private ArrayList searchSettingAList = new ArrayList();
		/// <summary>
		/// Replaced by the version string read from the decrypted data.
		/// </summary>
		private string fmuVersion = "2.0.0";
		private FdBinDataHeader binDataHeader = new FdBinDataHeader();
		private ArrayList pclFormBinDataAList = new ArrayList();
		private FdBinDataDefault defaultdata = new FdBinDataDefault();

		/// <summary>
		/// Constructor
		/// </summary>
		public DeviceImportHookImpl()
		{
		}

        /// <summary>
        /// Get List as Old Version
        /// </summary>
        /// <returns>Registration Device List</returns>
        List<Bean> IDeviceImportHook.GetOldVersionDeviceList()
        {
            List<Bean> oldDataList = new List<Bean>();

            RegistryKey fmuKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SYVOZA JALNEVO\Font Management Utility", false);
            if (fmuKey != null)
            {
                string[] keyNames = fmuKey.GetValueNames();
                bool isExist = false;
                foreach (string keyName in keyNames)
                {
                    // Ordinal comparison keeps the prefix match independent of the current
                    // culture.
                    if (keyName.StartsWith(binKey, StringComparison.Ordinal))
                    {
                        isExist = true;
                        break;
                    }
                }
                if (isExist)
                {
                    ReadOldData(oldDataList);
                }
            }

            return oldDataList;
        }

        /// <summary>
        /// Initialize Application Context
        /// </summary>
        /// <param name="AppContext">Application Context</param>
        /// <param name="NewDeviceSeed">Registration Device Seed Bean</param>
        /// <returns>Result</returns>
        bool IDeviceImportHook.Init(Bean AppContext, Bean NewDeviceSeed)
        {
            m_AppContext = AppContext;
            m_NewDeviceSeed = NewDeviceSeed;
            m_PluginFolder = AppContext.GetValueAsString("PluginFolder");
            return true;
        }

        /// <summary>
        /// Notification about Complete Registered Device
        /// </summary>
        /// <param name="RegistedDeviceList">Registered Device List</param>
        /// <returns>Result</returns>
        bool IDeviceImportHook.NotifyRegisteredDevice(List<Bean> RegistedDeviceList)
        {
            return true;
        }

        /// <summary>
        /// The four steps depend on each other in this order: raw registry bytes, decrypted bytes,
        /// parsed instance lists, then Beans built from regDevBinDataAList.
        /// </summary>
        private void ReadOldData(List<Bean> oldDataList)
        {
            byte[] rbt = new byte[0];

            GetRegistryKeyToByteData(ref rbt);

            byte[] decryptedbt = new byte[0];

            DecryptToByteData(rbt, ref decryptedbt);

            CopyByteDataToFdData(decryptedbt);

            BinDataToBeanList(oldDataList);
        }

        private bool GetRegistryKeyToByteData(ref byte[] rbt)
        {
            RegistryKey rgKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SYVOZA JALNEVO\Font Management Utility", false);

            if (rgKey != null)
            {
                ArrayList barr = new ArrayList();
                int lastKeyCnt = 0;
                string[] keyNames = rgKey.GetValueNames();
                byte[] bt = new byte[0];
                foreach (string keyName in keyNames)
                {
                    if (keyName.StartsWith(binKey, StringComparison.Ordinal))
                    {
                        // Values are fetched by building the names BinData1, BinData2 and so on
                        // from a counter, not from the enumerated name. Chunks therefore join in
                        // numeric order whatever order GetValueNames returns, and the number of
                        // matching names sets how many are read.
                        bt = (byte[])rgKey.GetValue(binKey + Convert.ToString(lastKeyCnt + 1));
                        lastKeyCnt++;
                        barr.Add(bt);
                    }
                }

                // The length assumes full 255-byte chunks followed by the last chunk: three chunks
                // with a 100-byte last one give 2 * 255 + 100 = 610 bytes.
                rbt = new byte[(barr.Count - 1) * BINBUF_SIZE + bt.Length];

                for (int i = 0; i < barr.Count; i++)
                {
                    byte[] tmpbt = (byte[])barr[i];
                    for (int j = 0; j < tmpbt.Length; j++)
                    {
                        // Chunk i lands at offset 255 * i, so the chunks are laid end to end.
                        rbt[BINBUF_SIZE * i + j] = tmpbt[j];
                    }
                }
            }

            return true;
        }

        private bool DecryptToByteData(byte[] bt, ref byte[] rbt)
        {
            // The joined buffer is decrypted as a whole with the Rijndael key and IV held by
            // FdEncript.
            rbt = FdEncript.DecryptAES(bt);

            return true;
        }

        private bool CopyByteDataToFdData(byte[] bt)
        {
            int offs = 0;

            // The header supplies the starting offsets of the registered-device, search-setting
            // and PCL-form sections, so each section is located on its own rather than by reading
            // straight through.
            binDataHeader.GetBinDataHeader(bt);

            offs = binDataHeader.RegDevOffset;

            // offs is passed by ref and each read advances it, so the version string, item count
            // and records must be read in exactly this order.
            fmuVersion = FdFileIO.GetStringFromByte(ref offs, bt);

            int itemCnt = FdFileIO.GetInt32FromByte(ref offs, bt);
            // Lists are cleared before filling so that a second import does not duplicate entries.
            regDevBinDataAList.Clear();
            for (int i = 0; i < itemCnt; i++)
            {
                FdBinDataRegDev bd = new FdBinDataRegDev();
                bd.GetBinDataRegDev(ref offs, bt);
                regDevBinDataAList.Add(bd);
            }

            offs = binDataHeader.SearchOffset;
            int searchItemCnt = FdFileIO.GetInt32FromByte(ref offs, bt);
            searchSettingAList.Clear();
            for (int i = 0; i < searchItemCnt; i++)
            {
                FdBinDataSrchSetting bd = new FdBinDataSrchSetting();
                bd.GetBinDataSearchSetting(ref offs, bt);
                searchSettingAList.Add(bd);
            }

            offs = binDataHeader.PclFormOffset;
            int pclFormItemCnt = FdFileIO.GetInt32FromByte(ref offs, bt);
            pclFormBinDataAList.Clear();
            for (int i = 0; i < pclFormItemCnt; i++)
            {
                FdBinDataPclForm bpfd = new FdBinDataPclForm();
                bpfd.GetBinDataPclForm(ref offs, bt);
                pclFormBinDataAList.Add(bpfd);
            }

            // The default data has no offset of its own and is read from wherever the last
            // PCL-form record ended.
            defaultdata.GetBinDataDefault(ref offs, bt);

            return true;
        }

        private void BinDataToBeanList(List<Bean> oldDataList)
        {
            Bean newDevBean;

            int keyCnt = 0;
            foreach (FdBinDataRegDev bd in regDevBinDataAList)
            {
                // Each device Bean is obtained from the seed given to Init; fields not set below
                // keep whatever that Bean carries.
                newDevBean = m_NewDeviceSeed.Copy();
                // Key numbers the devices 0, 1, 2 and so on in the order of the stored records.
                newDevBean.SetValue("Key", keyCnt);
                newDevBean.SetValue("GroupName", "");
                newDevBean.SetValue("RegistrationName", bd.RegDevName);
                newDevBean.SetValue("HostAddress", bd.IpAddress);
                newDevBean.SetValue("ModelName", bd.ModelName);
                newDevBean.SetValue("sysName", bd.SysName);
                newDevBean.SetValue("MacAddress", bd.MacAddress);
                newDevBean.SetValue("AdministratorPassword", bd.DevPassword);
                newDevBean.SetValue("IsAdminPasswordSaved", bd.SaveDevPwd);

                // The OpenAPI sub-Bean is read, filled and stored back under the same name.
                Bean newDevOpenApiBean = newDevBean.GetValueAsBean("OpenAPI");
                newDevOpenApiBean.SetValue("OpenApiLoginName", bd.OpenApiUserName);
                newDevOpenApiBean.SetValue("OpenApiPassword", bd.OpenApiPassword);
                newDevOpenApiBean.SetValue("OpenApiPort", bd.OpenApiPortNum);
                newDevOpenApiBean.SetValue("IsOpenApiPasswordSaved", bd.SaveOpenApiPwd);
                newDevBean.SetValue("OpenAPI", newDevOpenApiBean);

                oldDataList.Add(newDevBean);

                keyCnt++;
            }
        }
	}
}

/*
 * Adapts the font tool to the host's plugin interface. The host calls Init first to hand over the
 * application context, then ConfirmSelectedDevice to store the device list and selection, then
 * GetAction to get the form for a button press. GetAction sets the thread culture from the
 * context's language, limited to six supported cultures. It then builds the single-device
 * add/delete form or one of the bulk forms. Keys of devices whose single-device form is open are
 * tracked in a list. Bulk forms are told they may operate only while that list is empty, and a
 * form's close event removes its key.
 */
using System;
using System.Collections.Generic;
using DRADEVIO.bt.psda.Core.PluginAppInterface;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using pluginInterface = DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using System.Collections.Specialized;
using TeldaDor.PluginGui.DevicePanel;
using System.Threading;
using DRADEVIO.bt.psda.Core.DataContainer.DataArray;
using DRADEVIO.bt.psda.Core.DataContainer;
using TeldaDor.PluginGui;
using System.Globalization;


namespace TeldaDor.PluginImple
{
    internal class PluginAppImple : pluginInterface.IPlugin,IDisposable
    {
        private string m_PluginId = "";
        /// <summary>
        /// Set by Init and read on every GetAction call, so GetAction fails with a null reference
        /// if Init has not run.
        /// </summary>
        private Bean m_AppContext = null;
        /// <summary>
        /// Both lists are stored by ConfirmSelectedDevice and read later by GetAction and
        /// GetTargetDeviceBean for the FontAddDelete action.
        /// </summary>
        private List<Bean> m_DeviceList = null;
        private StringCollection m_SelectedList = null;
        /// <summary>
        /// Keys of devices with an open FontAddDelete form; a non-empty list makes CanBulkOperate
        /// return false.
        /// </summary>
        private StringCollection m_OperatePluginList = null;

        /// <summary>
        /// constructor
        /// </summary>
        public PluginAppImple()
        {
            m_OperatePluginList = new StringCollection();
        }
        #region pluginInterface.IPlugin メンバ

        /// <summary>
        /// 获取当前选中设备
        /// Set the current selected device
        /// </summary>
        /// <param name="extensionID"></param>
        /// <param name="actionID"></param>
        /// <param name="DeviceList"></param>
        /// <param name="SelectedDeviceList"></param>
        /// <returns></returns>
        bool pluginInterface.IPlugin.ConfirmSelectedDevice(
            string extensionID,
            string actionID,
            List<Bean> DeviceList,
            StringCollection SelectedDeviceList)
        {
            // Only stores the references; the host's lists are used as they are when GetAction
            // runs later.
            m_DeviceList = DeviceList;
            m_SelectedList = SelectedDeviceList;

            return true;
        }
        /// <summary>
        /// 「FontAddDelete、FontBulkAdd、FontBulkDelete」ボタンを押イベント
        /// 根据Action值做出相应的动作
        /// </summary>
        /// <param name="extensionID"></param>
        /// <param name="actionID"></param>
        /// <param name="DeviceList"></param>
        /// <param name="SelectedDeviceList"></param>
        /// <returns></returns>
        List<pluginInterface.IAction> pluginInterface.IPlugin.GetAction(
            string extensionID,
            string actionID,
            List<Bean> DeviceList,
            StringCollection SelectedDeviceList)
        {

            List<pluginInterface.IAction> ret = new List<pluginInterface.IAction>();
            #region 语言对应
            // Needs m_AppContext from Init; the value is normalised to a supported culture name
            // before use.
            string strLang = m_AppContext.GetValueAsString("Language");
            CheckCultureUI(ref strLang);

            // Both UI and formatting cultures are switched only when the normalised name differs
            // from the current UI culture, and only for the calling thread.
            if (strLang != System.Threading.Thread.CurrentThread.CurrentUICulture.Name)
            {
                System.Threading.Thread.CurrentThread.CurrentUICulture = new CultureInfo(strLang);
                System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo(strLang);
            }
            #endregion
           
            FdResource.Initialize();
            // 如果Action为FontAddDelete则打开字体添加删除画面
            if (actionID.Equals("FontAddDelete"))
            {
                AddDeleteMainForm newForm = new AddDeleteMainForm();
                newForm.OnClosePluginEvent += new AddDeleteMainForm.ClosePluginDelegate(ClosePlugin);

                // Uses the first stored selected key, so ConfirmSelectedDevice must have supplied
                // at least one key. The bean is null if no device in m_DeviceList has that key.
                newForm.TargetDeviceInfoBean = GetTargetDeviceBean(m_SelectedList[0]);
                // The key is registered after the form exists; ClosePlugin removes it when the
                // form raises OnClosePluginEvent.
                m_OperatePluginList.Add(m_SelectedList[0]);
                ret.Add(newForm);

            }
            // 如果Action为FontBulkAdd则打开字体批量添加画面
            else if (actionID.Equals("FontBulkAdd"))
            {
                BulkAddAction newForm = new BulkAddAction();
                // CanOperate is a snapshot taken here; a FontAddDelete form opened later does not
                // change it.
                newForm.CanOperate = CanBulkOperate();
                // Bulk actions use the DeviceList argument of this call, not the list stored by
                // ConfirmSelectedDevice.
                newForm.TargetDeviceBeanList = DeviceList;

                ret.Add(newForm);
            }
            // 如果Action为FontBulkDelete则打开字体批量删除画面
            else if (actionID.Equals("FontBulkDelete"))
            {
                BulkDeleteAction newForm = new BulkDeleteAction();
                newForm.CanOperate = CanBulkOperate();
                newForm.TargetDeviceBeanList = DeviceList;

                ret.Add(newForm);
            }
            // Any other actionID yields an empty list.
            return ret;

        }

        IDeviceDeleteHook pluginInterface.IPlugin.GetDeviceDeleteHook(string extensionID, string hookID)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        IDeviceImportHook pluginInterface.IPlugin.GetDeviceImportHook(string extensionID, string hookID)
        {
            return new DeviceImportHookImpl();
        }

        IDeviceRegistPanel pluginInterface.IPlugin.GetRegistDevicePanel(string categoryName)
        {
            PortDialog dialog = new PortDialog();
            return dialog;
        }

        IIsTargetDeviceHook pluginInterface.IPlugin.GetTargetDeviceHook(string extensionID, string hookID)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        bool pluginInterface.IPlugin.Init(Bean AppContext)
        {
            m_AppContext = AppContext;

            // Kept in m_PluginId but not read elsewhere in this class.
            m_PluginId = AppContext.GetValueAsString("pluginid");

            return true;
        }

        #endregion

        private Bean GetTargetDeviceBean(string key)
        {

            // Linear search returning the first bean whose "Key" value equals the key, or null
            // when none match.
            foreach (Bean bu in m_DeviceList)
            {
                if (key == bu.GetValueAsString("Key"))
                {
                    return bu;
                }
            }
            return null;
        }

        /// <summary>
        ///  ActionのON操作のCloseだけを担当する
        /// </summary>
        /// <param name="key"></param>
        private void ClosePlugin(string key)
        {
            // Removes only the first matching entry. If the same key was added by two
            // FontAddDelete forms, both must close before bulk operations are allowed.
            for (int i = 0; i < m_OperatePluginList.Count; i++)
            {
                if (m_OperatePluginList[i] == key)
                {
                    m_OperatePluginList.RemoveAt(i);
                    break;
                }
            }
        }

        private bool CanBulkOperate()
        {
            if (m_OperatePluginList.Count != 0)
            {
                return false;
            }

            return true;
        }
        /// <summary>
        /// 语言对应
        /// return cultureUI
        /// </summary>
        /// <param name="cultureUI"></param>
        private static void CheckCultureUI(ref string cultureUI)
        {
            try
            {
                // For example, "ja-JP" is kept as is, while "zh-CN", null or an empty string
                // becomes "en-US".
                if (string.CompareOrdinal(cultureUI, "ja-JP") == 0 ||
                    string.CompareOrdinal(cultureUI, "en-US") == 0 ||
                    string.CompareOrdinal(cultureUI, "fr-FR") == 0 ||
                    string.CompareOrdinal(cultureUI, "de-DE") == 0 ||
                    string.CompareOrdinal(cultureUI, "it-IT") == 0 ||
                    string.CompareOrdinal(cultureUI, "es-ES") == 0)
                {
                    return;
                }
                cultureUI = "en-US";
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        #region IDisposable メンバ

        void IDisposable.Dispose()
        {
        }

        #endregion
    }
}

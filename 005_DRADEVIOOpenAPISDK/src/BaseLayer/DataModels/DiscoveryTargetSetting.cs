/*
 * Holds the settings for one device search as plain get/set pairs: the search type, whether and
 * how target IP addresses are filtered, and a reference to the shared protocol parameters. No
 * setter checks its input, so any value set is returned unchanged, and Dispose releases nothing.
 */
using System.Net.Sockets;

using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.BaseLayer.DevRequest;
using DRADEVIO.OpenAPISDK.BaseLayer.RequestSchema;
using DRADEVIO.OpenAPISDK.BaseLayer.ResponseSchema;
using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.IO;
using DRADEVIO.OpenAPISDK.Security;
using System.Xml.Serialization;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DataModels
{
    // 検索‐初期化パラメータ
    internal class DiscoveryTargetSetting
    {
        #region メンバ
        /// <summary>
        /// The setter accepts any uint; only 1 and 2 carry a described meaning.
        /// </summary>
        private uint m_DiscoveryType;				// 機器の検索タイプ　[ 1 :SNMP v1 / v2c , 2 :UPnP ]
        private bool m_FilteringFlg;                // 検索対象フィルタリングする／しない
        private string m_FilteringString;           // 検索対象IPアドレスのﾌｨﾙﾀﾘﾝｸﾞ文字列
        /// <summary>
        /// Read together with FilteringFlg and FilteringString; 0, the value before any set,
        /// matches neither described state.
        /// </summary>
        private int m_Filtering;                    // 検索対象IPアドレスのﾌｨﾙﾀﾘﾝｸﾞ状態 1：Exclude 2：Include
        // プロトコルパラメータクラスへの参照がm_SettingParametersにあります。
        // m_SettingParameters領域は参照するだけで、本クラスでの開放はしておりません。
        private SettingProtcolParameter m_SettingParameters;	// システム共通の設定
        #endregion

        // コンストラクタ
        public DiscoveryTargetSetting()
        {
        }

        // 機器の検索に使用したリソースを解放する。
        public virtual void Dispose()
        {
        }

        // プロパティ
        // 機器の検索タイプ
        public uint DiscoveryType
        {
            get { return m_DiscoveryType; }
            set { m_DiscoveryType = value; }
        }
        // 検索対象IPアドレスのﾌｨﾙﾀﾘﾝｸﾞ状態
        public int Filtering
        {
            get { return m_Filtering; }
            set { m_Filtering = value; }
        }
        // 検索対象フィルタリングする／しない
        public bool FilteringFlg
        {
            get { return m_FilteringFlg; }
            set { m_FilteringFlg = value; }
        }
        // 検索対象IPアドレスのﾌｨﾙﾀﾘﾝｸﾞ文字列
        public string FilteringString
        {
            get { return m_FilteringString; }
            set { m_FilteringString = value; }
        }
        // システム共通の設定
        public SettingProtcolParameter SettingParameters
        {
            // Returns the same shared object that was set, not a copy, so changes made through it
            // are seen by every holder of that reference.
            get { return m_SettingParameters; }
            set { m_SettingParameters = value; }
        }
    }
}

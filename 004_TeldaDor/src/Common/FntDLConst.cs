/*
 * Holds only string constants, with no state or methods: three action identifiers, three lowercase
 * key names for plugin, action and extension ids, an access-limit identifier, and key names for
 * device, administrator password, access-limit, plugin-folder, OpenAPI, port, visibility and
 * language settings. Each value matters only where other code compares against it or looks it up,
 * so changing a string changes which stored or exchanged entry that code finds.
 */
using TeldaDor;
namespace TeldaDor.Common
{
	/// <summary>
	/// 定数クラス
	/// </summary>
	/// 
	internal class FntDLConst
	{
		#region 公開フィールド
		/// <summary>
		/// These three values identify the add/delete, bulk-add and bulk-delete font actions; they
		/// are matched as exact strings, so case and spelling must stay as they are.
		/// </summary>
		public const string ADD_DELETE_ACTION_ID = "FontAddDelete";
		public const string BULK_ADD_ACTION_ID = "FontBulkAdd";
		public const string BULK_DELETE_ACTION_ID = "FontBulkDelete";
		/// <summary>
		/// Unlike most keys here, these three are all lowercase, and lookups that use them must
		/// match that case.
		/// </summary>
		public const string PLUGIN_ID_STRING = "pluginid";
		public const string ACTION_ID_STRING = "actionid";
		public const string EXTENSION_ID_STRING = "extensionid";
		public const string ACCESSLIMIT_ID = "FMU.FontAccessLimit";
		public const string KEY_STRING = "Key";
		public const string HOSTADDRESS_STRING = "HostAddress";
		public const string GROUPNAME_STRING = "GroupName";
		public const string SYSNAME_STRING = "sysName";
		public const string REGISTRATIONNAME_STRING = "RegistrationName";
		public const string MACADDRESS_STRING = "MacAddress";
		public const string MODELNAME_STRING = "ModelName";
		public const string LOCALFILEMANAGEMENT_STRING = "IsLocalFileManagement";
		/// <summary>
		/// This password key and the flag key after it come as a pair: one names the stored value
		/// and the other names whether it was saved.
		/// </summary>
		public const string ADMINPASSWORD = "AdministratorPassword";
		public const string IS_ADMINPASSSAVED = "IsAdminPasswordSaved";
		public const string STARTDATETIME_STRING = "StartDatetime";
		public const string ENDDATETIME_STRING = "EndDatetime";
		public const string DESCRIPTION1_STRING = "Description1";
		public const string DESCRIPTION2_STRING = "Description2";
		public const string STATUS_STRING = "Status";
		public const string ACCESSLIMITTARGETLIST_STRING = "AccessLimitTargetList";
		public const string PLUGINFOLDER_STRING = "PluginFolder";
		/// <summary>
		/// The doubled backslashes are C# escapes, so the runtime string has single backslash
		/// separators.
		/// </summary>
		public const string INSTALLPATH_STRING = "SOFTWARE\\DRADEVIO\\Font Management Utility";
		public const string SYSOBJECTID_STRING = "sysObjectID";
		/// <summary>
		/// The OpenAPI keys name a version list, a login name, a password, a password-saved flag
		/// and a port.
		/// </summary>
		public const string OPENAPI_STRING = "OpenAPI";
		public const string OPENAPI_LIST_STRING = "OpenApiVersionList";
		public const string OPENAPI_LOGINNAME = "OpenApiLoginName";
		public const string OPENAPI_PASSWORD = "OpenApiPassword";
		public const string OPENAPI_IS_PASSWORDSAVE = "IsOpenApiPasswordSaved";
		public const string OPENAPI_PORT = "OpenApiPort";

		public const string RAWPORT = "RawPort";

		/// <summary>
		/// 選択対象の可否 － true:選択可/false:選択不可
		/// </summary>
		/// <remarks>key = "Visible",  value = 0 or 1 </remarks>
		public const string VISIBLE = "Visible";

		/// <summary>
		/// 言語
		/// </summary>
		/// <remarks>key="Language"</remarks>
		public const string LANGUAGE_STRING = "Language";
		#endregion
	}
}

/*
 * Carries what the SDK reports to application callbacks about a device request: the protocol
 * version, the device description, the message name, the parsed XML message, a function version
 * and an optional attachment stream, all held as public fields. Every constructor first chains to
 * the parameterless one, so any field that a shorter overload omits stays null.
 * OpenAPIMessageString exposes the same XML as text and converts in both directions.
 */
using System;
using System.IO;
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using Version = DRADEVIO.OpenAPISDK.BaseLayer.DataModels.Version;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
    /// <summary>
    /// 機器からの要求に関して、SDK内部での処理結果情報をアプリケーションに通知するためのデリゲート用のイベント引数です。<para />
    /// デリゲートにアクセスしてコールバック関数を加えることで、SDK内部での処理結果情報の通知を受けることが可能です<para />
    /// <see cref="DRADEVIO.OpenAPISDK.AppLayer.DevRequestManager"/> <para />
    /// </summary>
	public class DevReqCallbackArg : EventArgs
	{
		public Version OpenAPIVersion;
		public DeviceNetDescription DeviceInfo;
		public string OpenAPIMsgName;
		public XmlDocument OpenAPIMessage;
		public FunctionVersion FunctionVersion;
		public Stream AttachmentStream;

		public DevReqCallbackArg()
		{
			OpenAPIVersion = null;
			DeviceInfo = null;
			OpenAPIMsgName = null;
			OpenAPIMessage = null;
			FunctionVersion = null;
			AttachmentStream = null;
		}

		public DevReqCallbackArg(Version OpenAPIVersion,
			DeviceNetDescription DeviceInfo,
			string OpenAPIMsgName,
			XmlDocument OpenAPIMessage)
			: this()
		{
			this.OpenAPIVersion = OpenAPIVersion;
			this.DeviceInfo = DeviceInfo;
			this.OpenAPIMsgName = OpenAPIMsgName;
			this.OpenAPIMessage = OpenAPIMessage;
		}
		public DevReqCallbackArg(Version OpenAPIVersion,
			DeviceNetDescription DeviceInfo,
			string OpenAPIMsgName,
			XmlDocument OpenAPIMessage,
			FunctionVersion FunctionVersion)
			: this()
		{
			this.OpenAPIVersion = OpenAPIVersion;
			this.DeviceInfo = DeviceInfo;
			this.OpenAPIMsgName = OpenAPIMsgName;
			this.OpenAPIMessage = OpenAPIMessage;
			this.FunctionVersion = FunctionVersion;
		}
		public DevReqCallbackArg(Version OpenAPIVersion,
			DeviceNetDescription DeviceInfo,
			string OpenAPIMsgName,
			XmlDocument OpenAPIMessage,
			FunctionVersion FunctionVersion,
			Stream AttachmentStream
			)
			: this()
		{
			this.OpenAPIVersion = OpenAPIVersion;
			this.DeviceInfo = DeviceInfo;
			this.OpenAPIMsgName = OpenAPIMsgName;
			this.OpenAPIMessage = OpenAPIMessage;
			this.FunctionVersion = FunctionVersion;
			this.AttachmentStream = AttachmentStream;
		}

		public string OpenAPIMessageString
		{
			get
			{
				// When no document is set, the getter returns null rather than an empty string, so
				// the value passes unchanged back through the setter.
				if (OpenAPIMessage == null)
				{
					return null;
				}

				return OpenAPIMessage.OuterXml;

			}
			set
			{
				if (value == null)
				{
					OpenAPIMessage = null;
					return;
				}

				// The field is replaced before parsing, so if LoadXml throws an XmlException on
				// malformed text, OpenAPIMessage holds a new empty document rather than the
				// previous message.
				OpenAPIMessage = new XmlDocument();
				// Keeping whitespace nodes means OuterXml in the getter gives back the loaded
				// text's indentation and line breaks between elements instead of dropping them.
				OpenAPIMessage.PreserveWhitespace = true;
				OpenAPIMessage.LoadXml(value);
			}
		}
	}
}

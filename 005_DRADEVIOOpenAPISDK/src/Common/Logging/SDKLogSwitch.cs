/*
 * Turns a numeric log output level into one yes-or-no flag per log category. Each flag is true
 * only when OutputType is strictly greater than that category's OutputLog value. Setting
 * OutputType equal to a category's value therefore turns that category off, and OutputType can be
 * changed at any time.
 */
using System.Diagnostics;

namespace DRADEVIO.OpenAPISDK.Common.Logging
{
	internal class SDKLogSwitch
	{
		private int m_OutputType;

		public SDKLogSwitch(int outputType)
		{
			m_OutputType = outputType;
		}

		public int OutputType
		{
			get
			{
				return m_OutputType;
			}
			set
			{
				m_OutputType = value;
			}
		}

		/// <SUMMARY>
		/// OpenAPIメッセージのログ出力の可否
		/// </SUMMARY>
		public bool OpenAPIMessage
		{
			get
			{
				// Uses OutputLog.closing as the threshold for OpenAPI message logging, with the
				// same strictly-greater rule as the other flags.
				return (m_OutputType > (int)OutputLog.closing) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Fatalのログ出力の可否
		/// </SUMMARY>
		public bool Fatal
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Fatal) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Errorのログ出力の可否
		/// </SUMMARY>
		public bool Error
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Error) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Warningのログ出力の可否
		/// </SUMMARY>
		public bool Warn
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Warning) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Infoのログ出力の可否
		/// </SUMMARY>
		public bool Info
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Info) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Debugのログ出力の可否
		/// </SUMMARY>
		public bool Debug
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Debug) ? true : false;
			}
		}

		/// <SUMMARY>
		/// Traceのログ出力の可否
		/// </SUMMARY>
		public bool Trace
		{
			get
			{
				return (m_OutputType > (int)OutputLog.Trace) ? true : false;
			}
		}
	}
}

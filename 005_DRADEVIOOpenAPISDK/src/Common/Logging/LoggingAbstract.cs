/*
 * Defines the SDK's logging contract and the text of one log line. Subclasses implement one method
 * per Level, and the overloads without an exception pass null to them. SDKLogData stamps the time
 * when it is created. Its ToString joins time, level name, component, address and details with
 * tabs. The details are an OpenAPIMessageDetails or a DefaultDetails, each rendered by its own
 * ToString.
 */
using System;
using System.Net;

namespace DRADEVIO.OpenAPISDK.Common.Logging
{
	/// <summary>
	/// SDK のログ出力の基底クラス。Level は小さい順に並び、設定値以下のレベルだけが出力される。
	/// </summary>
	public abstract class LoggingAbstract
	{
		/// <summary>
		/// ログに出す SOAP 電文の先頭に付ける XML 宣言
		/// </summary>
		public const string XML_DECLARATION = "<?xml version=\"1.0\" encoding=\"utf-8\"?>";

		/// <summary>
		/// Numbered from 0 for NoLog up to 7 for Trace, so a higher number means more detail.
		/// </summary>
		public enum Level { NoLog, OpenAPIMessage, Fatal, Error, Warn, Info, Debug, Trace }

		/// <summary>
		/// Set and read only by subclasses; nothing in this base class checks it.
		/// </summary>
		protected Level m_Level;

		public abstract void OpenAPIMessage(string ipaddr, string comment, string msgname, WebHeaderCollection header, string body, string mime);
		public abstract void Fatal(string ipaddr, string comment, Exception exception);
		public abstract void Error(string ipaddr, string comment, Exception exception);
		public abstract void Warn(string ipaddr, string comment, Exception exception);
		public abstract void Info(string ipaddr, string comment, Exception exception);
		public abstract void Debug(string ipaddr, string comment, Exception exception);
		public abstract void Trace(string ipaddr, string comment, Exception exception);

		/// <summary>
		/// Only Error, Info and Trace have these short forms; the other levels must be called with
		/// an explicit exception or null.
		/// </summary>
		public void Error(string ipaddr, string comment)
		{
			Error(ipaddr, comment, null);
		}

		public void Info(string ipaddr, string comment)
		{
			Info(ipaddr, comment, null);
		}

		public void Trace(string ipaddr, string comment)
		{
			Trace(ipaddr, comment, null);
		}
	}

	/// <summary>
	/// SDKLogSwitch の閾値（出力種別 1..8 の 1 小さい値）
	/// </summary>
	internal enum OutputLog
	{
		/// <summary>
		/// Starting at 1 gives Fatal 2 through Trace 7, the same numbers as the Level members with
		/// those names.
		/// </summary>
		closing = 1, Fatal, Error, Warning, Info, Debug, Trace
	}

	/// <summary>
	/// ログ1行分のデータ
	/// </summary>
	public class SDKLogData
	{
		private DateTime m_Time;
		private int m_Level;
		private string m_Component;
		private string m_IpAddr;
		private object m_Details;

		/// <param name="level">2:OpenAPIMessage .. 8:Trace</param>
		public SDKLogData(int level, string component, string ipaddr, object details)
		{
			m_Time = DateTime.Now;
			m_Level = level;
			m_Component = component;
			m_IpAddr = ipaddr;
			m_Details = details;
		}

		public override string ToString()
		{
			// The level is shifted down by one to name a Level: 3 gives Fatal, 8 gives Trace, and
			// 1 gives NoLog. A number outside the enum prints as that number. In this custom
			// format, '/' and ':' become the current culture's date and time separators.
			return m_Time.ToString("yyyy/MM/dd HH:mm:ss.fff") + "\t" + (LoggingAbstract.Level)(m_Level - 1) + "\t"
				+ m_Component + "\t" + m_IpAddr + "\t" + m_Details;
		}
	}

	/// <summary>
	/// OpenAPI 電文ログの内容
	/// </summary>
	public class OpenAPIMessageDetails
	{
		private string m_MsgName;
		private string m_Body;

		public OpenAPIMessageDetails(string msgname, string body)
		{
			m_MsgName = msgname;
			m_Body = body;
		}

		public override string ToString()
		{
			return m_MsgName + "\t" + m_Body;
		}
	}

	/// <summary>
	/// 通常ログの内容
	/// </summary>
	public class DefaultDetails
	{
		private string m_Comment;
		private Exception m_Exception;

		public DefaultDetails(string comment, Exception exception)
		{
			m_Comment = comment;
			m_Exception = exception;
		}

		public override string ToString()
		{
			// The exception is written through its ToString, so its type, message and stack trace
			// follow the comment after a tab. Without an exception, only the comment remains.
			return m_Comment + (m_Exception == null ? "" : "\t" + m_Exception);
		}
	}
}

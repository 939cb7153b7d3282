/*
 * Writes SDK log records through an SDKWriter, each tagged with the library name, an IP address
 * string and a numeric level code. The constructors turn an integer output setting into a Level
 * and create the writer only when that level is not NoLog. Each log method then compares the
 * configured level with its own before it touches the writer. Null address, comment, message name
 * or body values become empty strings, and a failed write goes to Error, which also echoes each
 * call to the console.
 */
using System;

namespace DRADEVIO.OpenAPISDK.Common.Logging
{
	public class Logger : LoggingAbstract
	{
		private const string BASELAYER_NAME = "SDKBaseLibrary";
		private SDKWriter	 m_SDKWriter;
		private string       m_HostIPAddress;
		private int          m_HostPort;

        /// <summary>
        /// コンストラクタ<para />
        /// </summary>
		private Logger()
		{
			m_SDKWriter		= null;
			// Every public constructor chains here, so the host address is looked up once per
			// logger and the level starts at NoLog until ConvertLevel replaces it.
			m_HostIPAddress = Util.DnsUtil.GetHostIPAddress();
			m_HostPort		= 0;
			m_Level			= LoggingAbstract.Level.NoLog;
		}

        /// <summary>
        /// コンストラクタ<para />
        /// </summary>
        /// <param name="folderPath">ログフォルダのフルパス</param>
        /// <param name="outputType">出力対象とするログレベル</param>
		public Logger(string folderPath, int outputType)
			: this(folderPath, outputType, 10)
		{
		}

        /// <summary>
        /// コンストラクタ<para />
        /// </summary>
        /// <param name="folderPath">ログフォルダのフルパス</param>
        /// <param name="outputType">出力対象とするログレベル</param>
        /// <param name="maxSize">ログファイルに出力するサイズ</param>
		public Logger(string folderPath, int outputType, long maxSize) : this()
		{
			m_Level = ConvertLevel(outputType);

			// With NoLog no writer is created and m_SDKWriter stays null, so every path that
			// writes must first pass a level check.
			if (m_Level != Level.NoLog)
			{
				m_SDKWriter = new SDKWriter(folderPath, maxSize);
			}
		}

		/// <summary>
		/// Maps the integer setting to a Level. For example, 5 gives Warn, while 1 gives NoLog just
		/// as an unknown value does.
		/// </summary>
		private Level ConvertLevel(int outputType)
		{
            Level levelRet = Level.NoLog;

            // Unmatched values fall through with levelRet still NoLog, so 0, negative numbers or 9
            // turn logging off instead of throwing.
            switch (outputType)
            {
                case 1:
                    levelRet = Level.NoLog;
                    break;
                case 2:
                    levelRet = Level.OpenAPIMessage;
                    break;
                case 3:
                    levelRet = Level.Fatal;
                    break;
                case 4:
                    levelRet = Level.Error;
                    break;
                case 5:
                    levelRet = Level.Warn;
                    break;
                case 6:
                    levelRet = Level.Info;
                    break;
                case 7:
                    levelRet = Level.Debug;
                    break;
                case 8:
                    levelRet = Level.Trace;
                    break;
            }
            return levelRet;
		}

        


		/// <summary>
		/// Records a protocol message's name and body under code 2, after a null address, name or
		/// body has been replaced by an empty string.
		/// </summary>
		public override void OpenAPIMessage(string ipaddr, string comment, string msgname, 
			System.Net.WebHeaderCollection header, string body, string mime)
		{
			try
			{
				if(m_Level >= Level.OpenAPIMessage)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(msgname == null)
					{
						msgname = "";
					}
					if(body == null)
					{
                        body = "";
					}
                    SDKLogData logdata = new SDKLogData(2, BASELAYER_NAME, ipaddr, new OpenAPIMessageDetails(msgname, body));
                    m_SDKWriter.WriteLine(logdata.ToString());
				}
			}catch(Exception ex)
			{
				// A write failure is handed to Error, so the caller never sees the exception.
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public override void Fatal(string ipaddr, string comment, System.Exception exception)
		{
			try
			{
				if(m_Level >= Level.Fatal)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

                    // The codes 2 to 8 passed to SDKLogData across these methods use the same
                    // numbers as ConvertLevel, so a record's code equals the setting that names
                    // its level; Fatal, for example, is 3 in both.
                    SDKLogData logdata = new SDKLogData(3, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
		            m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		/// <summary>
		/// Unlike the other methods, this one prints to the console on every call before any level
		/// check, so messages appear there even when logging is off. A null ipaddr or comment
		/// prints as empty text through string concatenation.
		/// </summary>
		public override void Error(string ipaddr, string comment, System.Exception exception)
		{

            if (exception != null)
            {
                System.Console.WriteLine(ipaddr + "/" + comment + "/" + exception.Message);
            }
            else
            {
                System.Console.WriteLine(ipaddr + "/" + comment + "/ Exception is null");
            }


            try
			{
				if(m_Level >= Level.Error)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

					SDKLogData logdata = new SDKLogData(4, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
					m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public override void Warn(string ipaddr, string comment, System.Exception exception)
		{
			try
			{
				if(m_Level >= Level.Warn)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

					SDKLogData logdata = new SDKLogData(5, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
					m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public override void Info(string ipaddr, string comment, System.Exception exception)
		{
			try
			{
				if(m_Level >= Level.Info)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

					SDKLogData logdata = new SDKLogData(6, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
					m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public override void Debug(string ipaddr, string comment, System.Exception exception)
		{
			try
			{
				if(m_Level >= Level.Debug)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

					SDKLogData logdata = new SDKLogData(7, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
					m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public override void Trace(string ipaddr, string comment, System.Exception exception)
		{
			try
			{
				if(m_Level >= Level.Trace)
				{
					if(ipaddr == null)
					{
						ipaddr = "";
					}
					if(comment == null)
					{
						comment = "";
					}

					SDKLogData logdata = new SDKLogData(8, BASELAYER_NAME, ipaddr, new DefaultDetails(comment ,exception));
					m_SDKWriter.WriteLine(logdata.ToString());
				}
			}
			catch(Exception ex)
			{
				Error(ipaddr, "Cannot write log.", ex);
			}
		}

		public string HostIPAddress
		{
			get { return m_HostIPAddress; }
			set { m_HostIPAddress = value; }
		}

		public int HostPort
		{
			get { return m_HostPort; }
			set { m_HostPort = value; }
		}
	}
}

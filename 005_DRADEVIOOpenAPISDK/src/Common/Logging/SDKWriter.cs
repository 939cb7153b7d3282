/*
 * Writes log lines to files without blocking the caller. WriteLine puts each message on a static
 * synchronized queue and pulses a shared lock. One static background thread, started by the first
 * instance created, drains the queue in order and appends each message as a single line. It
 * alternates between two files in the log folder, starting over in the older file once both exceed
 * the size limit. Because that thread is bound to the first instance, messages from every instance
 * are written using that instance's folder and size limit.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Collections;

namespace DRADEVIO.OpenAPISDK.Common.Logging
{
	/// <SUMMARY>
	/// SDKログ書き込みクラス
	/// </SUMMARY>
	public class SDKWriter
	{
		// ログファイル名
		private const string FILE1 = "OpenAPISDK1.log";
		private const string FILE2 = "OpenAPISDK2.log";
		
		//ロックオブジェクト
		private static readonly object syncObject = new object();
		/// <summary>
		/// Static, so only the first SDKWriter starts a writer thread; later instances only add to
		/// the shared queue.
		/// </summary>
		private static Thread m_LogWriteThread;
		private static Queue m_JobQueue = Queue.Synchronized(new Queue());

		private string m_LogFolderPath;		//ログファイルの出力先
		/// <summary>
		/// Set from megabytes, for example maxSize 5 gives 5 * 1024 * 1024 = 5,242,880 bytes; it
		/// stays 0 if the path handling above threw.
		/// </summary>
		private Int64 m_MaxSize;				//ログファイルの最大サイズ(BYTE)

		/// <SUMMARY>
		/// コンストラクタ
		/// </SUMMARY>
		/// <PARAM name="folderPath">出力先フォルダ</PARAM>
		/// <PARAM name="maxSize">ファイルの最大サイズ(M)</PARAM>
		public SDKWriter(string folderPath, Int64 maxSize)
		{
			try
			{
				// 出力先パスの取得
				if (!Path.IsPathRooted(folderPath))
				{
					m_LogFolderPath = Path.GetFullPath(folderPath);
				}
				else
				{
					m_LogFolderPath = folderPath;
				}

				// フォルダを作る
				if (!Directory.Exists(m_LogFolderPath))
				{
					Directory.CreateDirectory(m_LogFolderPath);
				}

				// ファイルの最大サイズ
				m_MaxSize = maxSize * 1024 * 1024;

			}
			catch (Exception e)
			{
				// この例外処理はトレース関係の例外を無視する。
				Console.WriteLine("SDKWriter Error: It failed in making the SDK log file." + e.Message);
			}

			if (m_LogWriteThread == null)
			{
				// スレッド起動
				m_LogWriteThread = new Thread(this.LogWriteThread);
				m_LogWriteThread.Name = "OpenAPISDK LogWrite";
				// バックグラウンドスレッドに設定
				m_LogWriteThread.IsBackground = true;
				// スレッドスタート
				m_LogWriteThread.Start();
			}
		}
		/// <SUMMARY>
		/// ログ出力
		/// </SUMMARY>
		/// <PARAM name="message">出力メッセージ</PARAM>
		public void WriteLine(string message)
		{
			//順番にログに書き込まれるべきである
			m_JobQueue.Enqueue(message);
			// Pulse under the lock wakes the writer if it waits.
			lock (syncObject)
			{
				// WriteLine enqueues before taking the lock, and the writer checks Count while
				// holding it, so a message queued just after the writer finished draining either
				// makes it skip Wait or arrives with a Pulse after Wait has begun.
				Monitor.Pulse(syncObject);
			}
		}

		/// <SUMMARY>
		/// ファイル重複
		/// </SUMMARY>
		/// <PARAM name="directoryPath">directoryPath</PARAM>
		/// <PARAM name="maxSize">maxSize</PARAM>
		/// <RETURNS>触らないファイル名</RETURNS>
		private string OpenSDKWriter(string directoryPath, Int64 maxSize)
		{
			//ファイル1を触れる
			string FilePath = directoryPath + Path.DirectorySeparatorChar + FILE1;
			//もうあるならば
			if (System.IO.File.Exists(FilePath))
			{
				FileInfo fi1 = new FileInfo(FilePath);
				// Runs for every message, so the sizes are checked again on each write. File 1 is
				// used while it is missing or at most maxSize; file 2 is tried only after file 1
				// has grown past the limit.
				if (fi1.Length > maxSize)
				{
					//ファイル2を触る
					FilePath = directoryPath + Path.DirectorySeparatorChar + FILE2;
					//もうあるならば
					if (System.IO.File.Exists(FilePath))
					{
						FileInfo fi2 = new FileInfo(FilePath);
						if (fi2.Length > maxSize)
						{
							//ちょっと状態を確認する
							if (fi2.LastWriteTime > fi1.LastWriteTime)
							{
								// When both files are over the limit, the one with the older
								// last-write time is deleted and reused. If file 2 is newer, file
								// 1 is cleared; if the times are equal, file 2 is cleared.
								FilePath = directoryPath + Path.DirectorySeparatorChar + FILE1;
							}
							else
							{
								FilePath = directoryPath + Path.DirectorySeparatorChar + FILE2;
							}
							// ファイルを削除する
							System.IO.File.Delete(FilePath);
						}
					}
				}
			}
			return FilePath;
		}

		private void LogWriteThread()
		{
			while (true)
			{
				while (m_JobQueue.Count > 0)
				{
					// ログファイルを開く
					string Message = m_JobQueue.Peek().ToString();
					// Line breaks inside a message are flattened to spaces, so each queued message
					// takes exactly one line in the file.
					Message = Message.Replace(Environment.NewLine, " ");
            
					try
					{
						// The file is opened and closed for each message; FileShare.ReadWrite lets
						// other processes read the log while it is being written.
						using (StreamWriter sw = new StreamWriter(new FileStream(OpenSDKWriter(m_LogFolderPath, m_MaxSize), FileMode.Append, FileAccess.Write, FileShare.ReadWrite), Encoding.Default))
						{
							sw.WriteLine(Message);
							sw.Flush();
						}
						//正常にログを書き込む、はずしてね
						m_JobQueue.Dequeue();
					}				
					catch (Exception exc)
					{
						//ここはログ書かないので置いといて下させ
						Trace.WriteLine("File Write Error:" + exc.Message);
						// A message that fails to write is still removed, so one bad write cannot
						// stall the queue; Peek before Dequeue keeps a message queued until its
						// write has been tried.
						m_JobQueue.Dequeue();
					}
				}
				//コードを実行することをしばらく禁じ、オブジェクトのロックを取得する。
				lock (syncObject)
				{
					//命令に来るまで待ち（ロック外で積まれた分があれば待たない）
					if (m_JobQueue.Count == 0) Monitor.Wait(syncObject);
				}

			}
		}
	}
}

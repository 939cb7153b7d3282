/*
 * Writes through Logger and SDKWriter into one temp folder and polls OpenAPISDK1.log and
 * OpenAPISDK2.log until a marker appears. Each test uses a fresh GUID marker, so lines left in the
 * shared folder by the other test don't count.
 */
using System;
using System.IO;
using System.Threading;
using DRADEVIO.OpenAPISDK.Common.Logging;
using Xunit;

namespace DRADEVIO.OpenAPISDK.Tests
{
	/// <summary>
	/// Logger and SDKWriter. The writer thread keeps the first writer's folder and size, so every
	/// test here shares one folder and a 1 MB limit.
	/// </summary>
	public class LoggerTests
	{
		/// <summary>
		/// Static, so both tests share one folder per run, and the GUID keeps it apart from other
		/// runs.
		/// </summary>
		static readonly string Folder = Path.Combine(Path.GetTempPath(), "sdklog-" + Guid.NewGuid().ToString("N"));

		/// <summary>
		/// Retries up to 100 times at 50 ms (about 5 s), joining both files each time, and returns
		/// the last text read even if the count was never reached, leaving the asserts to fail.
		/// </summary>
		static string ReadLogs(string marker, int expectedCount)
		{
			string text = "";
			for (int i = 0; i < 100; i++)
			{
				text = "";
				foreach (string f in new[] { "OpenAPISDK1.log", "OpenAPISDK2.log" })
				{
					string p = Path.Combine(Folder, f);
					// shared for writing as the writer opens it: a read-only share would make its writes fail
					if (File.Exists(p))
						using (StreamReader r = new StreamReader(new FileStream(p, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
							text += r.ReadToEnd();
				}
				// Counts occurrences as the number of split parts minus one; for example, "a m b
				// m" split on "m" gives three parts, so two occurrences.
				if (text.Split(new[] { marker }, StringSplitOptions.None).Length - 1 >= expectedCount) break;
				Thread.Sleep(50);
			}
			return text;
		}

		[Fact]
		public void LoggerWritesItsLevelAndAboveOnly()
		{
			string m = Guid.NewGuid().ToString("N");
			Logger log = new Logger(Folder, 5, 1);		// 5 = Warn
			log.Trace("127.0.0.1", m + "-trace", null);
			log.Debug("127.0.0.1", m + "-debug", null);
			log.Info("127.0.0.1", m + "-info");
			log.Warn("127.0.0.1", m + "-warn", null);
			log.Error("127.0.0.1", m + "-error");
			log.Fatal("127.0.0.1", m + "-fatal", new InvalidOperationException("boom"));
			// The message line counts toward the four expected markers even though the level is
			// Warn, alongside warn, error and fatal.
			log.OpenAPIMessage("127.0.0.1", "send", m + "-msg", null, "<AppReqX/>", null);
			string text = ReadLogs(m, 4);
			Assert.Contains(m + "-warn", text);
			Assert.Contains(m + "-error", text);
			Assert.Contains(m + "-fatal", text);
			Assert.Contains("boom", text);
			Assert.Contains(m + "-msg", text);
			Assert.DoesNotContain(m + "-info", text);
			Assert.DoesNotContain(m + "-debug", text);
			Assert.DoesNotContain(m + "-trace", text);
		}

		[Fact]
		public void SdkWriterRotatesToTheSecondFileOverTheLimit()
		{
			SDKWriter writer = new SDKWriter(Folder, 1);
			string line = new string('x', 1000);
			// 1100 lines of 1000 characters plus newlines come to over 1,100,000 bytes, which is
			// above 1 MB (1,048,576), so the marker written next lands in the second file.
			for (int i = 0; i < 1100; i++) writer.WriteLine(line);
			string m = Guid.NewGuid().ToString("N");
			writer.WriteLine(m);
			ReadLogs(m, 1);
			Assert.True(new FileInfo(Path.Combine(Folder, "OpenAPISDK1.log")).Length > 1024 * 1024);
			Assert.Contains(m, File.ReadAllText(Path.Combine(Folder, "OpenAPISDK2.log")));
		}
	}
}

/*
 * Drives native OpenSSL through COpenSSL for the TLS side of the device-request server. The call
 * order is: InitSSLServer builds a context from one PEM file, then BeginAccept_SSL attaches a
 * session to an accepted socket and runs the handshake. SSL_readDX and SSL_writeDX then move data,
 * and SSL_shutdown frees session and context. All per-connection state lives in
 * OpenSSLWrapperData. SSL_readDX reuses DevRequest.ReadHttpRequest to frame HTTP over SSL_read.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.OpenSSLNET;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	/// <summary>
	/// TLS 接続1本分のデータ
	/// </summary>
	internal class OpenSSLWrapperData
	{
		public string m_HostIpAddr;
		public LoggingAbstract m_Log;
		/// <summary>証明書と秘密鍵を含む PEM ファイル</summary>
		public string m_strCertificateFilePath;
		public Socket m_ClientSocket;
		/// <summary>
		/// IntPtr.Zero marks a handle not yet created or already freed, and SSL_shutdown checks for
		/// it.
		/// </summary>
		public IntPtr m_Ctx = IntPtr.Zero;
		public IntPtr m_Ssl = IntPtr.Zero;
		/// <summary>
		/// Holds bytes read past one request, so the next SSL_readDX starts with them.
		/// </summary>
		public MemoryStream m_Pending = new MemoryStream();
	}

	/// <summary>
	/// デバイス要求サーバーの TLS（COpenSSL 経由の OpenSSL）
	/// </summary>
	internal class OpenSSLWrapper
	{
		private const int SSL_FILETYPE_PEM = 1;

		public OpenSSLWrapper()
		{
		}

		/// <summary>
		/// SSL_CTX を作り、証明書ファイルから証明書と秘密鍵を読み込む
		/// </summary>
		public bool InitSSLServer(ref OpenSSLWrapperData data)
		{
			data.m_Ctx = COpenSSL.SSL_CTX_new(COpenSSL.SSLv23_method());
			if (data.m_Ctx == IntPtr.Zero)
			{
				return false;
			}
			// One file supplies both the chain and the key. The calls short-circuit, and on false
			// the context stays in m_Ctx until SSL_shutdown frees it.
			return COpenSSL.SSL_CTX_use_certificate_chain_file(data.m_Ctx, data.m_strCertificateFilePath) == 1
				&& COpenSSL.SSL_CTX_use_PrivateKey_file(data.m_Ctx, data.m_strCertificateFilePath, SSL_FILETYPE_PEM) == 1
				&& COpenSSL.SSL_CTX_check_private_key(data.m_Ctx) == 1;
		}

		/// <summary>
		/// 受け付けたソケットで TLS のハンドシェイクを行う
		/// </summary>
		public bool BeginAccept_SSL(ref OpenSSLWrapperData data, Socket socket)
		{
			data.m_Ssl = COpenSSL.SSL_new(data.m_Ctx);
			if (data.m_Ssl == IntPtr.Zero)
			{
				return false;
			}
			// OpenSSL reads and writes the socket directly through its descriptor, not through the
			// managed Socket.
			COpenSSL.SSL_set_fd(data.m_Ssl, socket.Handle.ToInt32());
			return COpenSSL.SSL_accept(data.m_Ssl) == 1;
		}

		/// <summary>
		/// HTTP 要求1件を読む。戻り値はバイト数、0 以下は読めなかった、-2 は keepAliveTimeout ミリ秒の無通信。
		/// </summary>
		public int SSL_readDX(ref OpenSSLWrapperData data, ref string request, ref byte[] requestBytes, int keepAliveTimeout)
		{
			if (data.m_Ssl == IntPtr.Zero)
			{
				return -1;
			}
			IntPtr ssl = data.m_Ssl;
			Socket socket = data.m_ClientSocket;
			// Anonymous methods cannot capture a ref parameter, so d copies the reference. It
			// points at the same object, so m_Pending updates persist.
			OpenSSLWrapperData d = data;
			ReadBytes read = delegate(byte[] buf)
			{
				// Poll takes microseconds, so a keepAliveTimeout of 5000 ms waits 5,000,000 μs
				// before returning -2.
				if (!socket.Poll(keepAliveTimeout * 1000, SelectMode.SelectRead))
				{
					return -2;
				}
				IntPtr p = Marshal.AllocHGlobal(buf.Length);
				try
				{
					// SSL_read results of zero or less pass straight through and end
					// ReadHttpRequest.
					int n = COpenSSL.SSL_read(ssl, p, buf.Length);
					if (n > 0)
					{
						Marshal.Copy(p, buf, 0, n);
					}
					return n;
				}
				finally
				{
					Marshal.FreeHGlobal(p);
				}
			};
			byte[] bytes;
			int len = DevRequest.ReadHttpRequest(d.m_Pending, read, delegate(byte[] b) { SSL_writeDX(ref d, b); }, out bytes);
			if (len > 0)
			{
				requestBytes = bytes;
				request = Encoding.UTF8.GetString(bytes);
			}
			return len;
		}

		public int SSL_writeDX(ref OpenSSLWrapperData data, byte[] buffer)
		{
			IntPtr p = Marshal.AllocHGlobal(buffer.Length);
			try
			{
				Marshal.Copy(buffer, 0, p, buffer.Length);
				return COpenSSL.SSL_write(data.m_Ssl, p, buffer.Length);
			}
			finally
			{
				Marshal.FreeHGlobal(p);
			}
		}

		public void SSL_shutdown(ref OpenSSLWrapperData data)
		{
			if (data.m_Ssl != IntPtr.Zero)
			{
				COpenSSL.SSL_shutdown(data.m_Ssl);
				COpenSSL.SSL_free(data.m_Ssl);
				data.m_Ssl = IntPtr.Zero;
			}
			if (data.m_Ctx != IntPtr.Zero)
			{
				COpenSSL.SSL_CTX_free(data.m_Ctx);
				data.m_Ctx = IntPtr.Zero;
			}
		}

		/// <summary>
		/// このスレッドの OpenSSL エラーキューを消す
		/// </summary>
		public void ClearMemory()
		{
			COpenSSL.ERR_clear_error();
		}
	}
}

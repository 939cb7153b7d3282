/*
 * Serves one accepted device connection over SSL. It sets up the SSL session on the socket, then
 * loops reading HTTP requests, passing each one to the base class's DoEvent and writing the
 * returned bytes back. The loop continues while the peer keeps the connection alive. It ends on a
 * read timeout, a zero or negative read, a null or dummy response, a null request, or a
 * Connection: close header. Session setup and writes go through the OpenSSLWrapper singleton and
 * are serialized across instances by a static mutex. Whatever ends the loop, the finally block
 * shuts down SSL and then closes the socket.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading;
using System.IO;
using System.Resources;
using System.Security.AccessControl;
using System.Net.Sockets;

using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.Common.Http;
using DRADEVIO.OpenAPISDK.BaseLayer.ResponseSchema;
using DRADEVIO.OpenAPISDK.BaseLayer.RequestSchema;
using DRADEVIO.OpenAPISDK.IO;
using DRADEVIO.OpenAPISDK.Common;

using DRADEVIO.OpenAPISDK.OpenSSLNET;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
    internal class DevReqSSL : DevRequest
    {
	    /// <summary>
	    /// Static, so a single mutex guards the wrapper singleton for every connection at once;
	    /// reads are not taken under it.
	    /// </summary>
	    private static Mutex m_Mutex = new Mutex();
        private OpenSSLWrapper m_OpenSSLWrapper;
        private OpenSSLWrapperData m_OpenSSLWrapperData;
        private string m_CertificateFile;
        /// <summary>
        /// Passed by reference to DoEvent for each request; the constructor does not check it for
        /// null.
        /// </summary>
        private DevReqDatList m_DevReqList;
        /// <summary>
        /// Loop flag: true keeps reading further requests on the same connection, and false ends
        /// the session after the current request.
        /// </summary>
        private bool m_NotKeepAliveTimeout;

        public DevReqSSL(Socket socket, string certificateFilePath, DevReqDatList devReqList)
        :base(socket)
        {
            // The socket and certificate path are checked here. The certificate file must exist at
            // construction time, but it is handed to the SSL setup only when ReceiveEvent runs.
            if (null == socket)
            {
	            // コンストラクタの引数チェック。Socketの値が不正
	            throw new ArgumentNullException("socket");
            }

            // 機器からの要求を受信するSocketを保存
            m_ClientSocket = socket;

            if (null == certificateFilePath)
            {
	            // コンストラクタの引数チェック。certificateFilePath値が不正
	            throw new ArgumentNullException("certificateFilePath");
            }
            if (false == System.IO.File.Exists(certificateFilePath))
            {
	            // コンストラクタの引数チェック。指定パスが存在しない。
	            throw new System.IO.FileNotFoundException("Unable to find the specified file.", "certificateFilePath");
            }

            m_CertificateFile = certificateFilePath;
            m_DevReqList = devReqList;
        }

        // 機器からの要求を受信するソケットからの受信があったときに呼び出されるイベント。成功時の処理
        // 非同期処理の結果をコールバック、コミュニケーションＩＤが一致しないときは、ユーザーアプリケーションにコールバックしない
        public void ReceiveEvent()
        {
            if (m_Log != null) m_Log.Trace("UnkownHost", "-> public virtual void ReceiveEvent()");
            try
            {

                if (m_Log != null)
                    m_Log.Trace(m_HostIpAddr, "DevReqSSL_Init");

                // Setup runs under the static mutex because the wrapper is a shared singleton;
                // failures here are logged, and the read loop still starts afterwards.
                m_Mutex.WaitOne();
                try
                {
                    try
                    {
                        m_OpenSSLWrapperData = new OpenSSLWrapperData();
                        m_OpenSSLWrapperData.m_HostIpAddr = this.m_HostIpAddr;
                        m_OpenSSLWrapperData.m_Log = this.m_Log;
                        m_OpenSSLWrapperData.m_strCertificateFilePath = this.m_CertificateFile;
                        m_OpenSSLWrapperData.m_ClientSocket = this.m_ClientSocket;

                        m_OpenSSLWrapper = OpenSSLWrapperSingleton.Instance;
                        if (!m_OpenSSLWrapper.InitSSLServer(ref m_OpenSSLWrapperData))
                        {
                            if (m_Log != null)
				                m_Log.Error(m_HostIpAddr, "SSL server initialize error.");
                        }

                        if (!m_OpenSSLWrapper.BeginAccept_SSL(ref m_OpenSSLWrapperData, m_ClientSocket))
                        {
                            if (m_Log != null)
				                m_Log.Error(m_HostIpAddr, "Cannot begin accept SSL.");
                        }
                    }
                    catch (Exception ex)
                    {
                        if (m_Log != null)
				            m_Log.Error(m_HostIpAddr, ex.Message);
                    }
                }
                finally
                {
                    // The mutex is released in finally, so an exception during setup cannot leave
                    // it held and block every other connection.
                    m_Mutex.ReleaseMutex();
                }
                m_NotKeepAliveTimeout = true;

                // 受信したデータを要求解析
                byte[] response = null;
                while (m_NotKeepAliveTimeout)
                {
                    if (m_Log != null)
                        m_Log.Trace(m_HostIpAddr, "DevReqSSL_Read");

                    string request = null;
                    byte[] requestB = null;
                    try
                    {
                        // Waits at most m_KeepAliveTimeout for the next request and fills both the
                        // string and byte forms. A return of -2 is treated as the keep-alive
                        // timeout, and any value of zero or less ends the session.
                        int requestlen = m_OpenSSLWrapper.SSL_readDX(ref m_OpenSSLWrapperData, ref request, ref requestB, m_KeepAliveTimeout);
                        if (requestlen <= 0)
                        {
                            if (requestlen == -2)
                            {
                                if (m_Log != null)
                                {
                                    m_Log.Trace(m_HostIpAddr, "Keep-Alive TimeOut." + "(" + (int)m_ClientSocket.Handle + ")");
                                    m_NotKeepAliveTimeout = false;  // TimeOutしたので、接続を切る設定にして、処理を終了する。
                                }
                            }
                            else
                            {
                                if (m_Log != null)
                                    m_Log.Trace(m_HostIpAddr, "Request length is zero.");
                            }
                            // Returning here still runs the outer finally, which shuts down SSL
                            // and closes the socket.
                            return;
                        }

                        if (m_Log != null)
                            m_Log.Trace(m_HostIpAddr, String.Format("Request length is {0}.", requestlen));

                        // 受信したデータの送信元機器のIPアドレス取得
                        string ip = base.GetIPAddressFromSocket(m_ClientSocket);
                        if (m_Log != null)
                            m_Log.Info(m_HostIpAddr, String.Format("Request receive complate from [{0}]", ip));

                        // 要求コンテナ
                        RequestContainer reqcon = new RequestContainer();
                        reqcon.requestLength = requestlen;
                        reqcon.requestByte = requestB;
                        reqcon.requestString = request;

                        // イベント通知（要求を解析したとき）
                        response = base.DoEvent(ip, reqcon, ref m_DevReqList);
                        // A null response, or one equal to the UTF-8 bytes of AppReqDummy, means
                        // nothing is to be sent back, and the session ends without a write.
                        if ((response == null) || (response.SequenceEqual(Encoding.UTF8.GetBytes("AppReqDummy"))))
                        {
                            if (m_Log != null)
                                m_Log.Trace(m_HostIpAddr, "response is null. AppReqDummy");
                            return;
                        }
                    }
                    catch (Exception e)
                    {
                        if (m_Log != null)
                            m_Log.Error(m_HostIpAddr, e.Message);

                        // A failure while reading or dispatching still produces an HTTP server
                        // error with a SOAP fault body, which is written below. If request is
                        // still null at this point, the loop breaks after the write.
                        response = base.CreateResponseMessage(HTTP_HEADER_SERVER_ERR, HTTP_BODY_SOAP_FAULT);
                    }

                    // 受信したデータのソケットにデータを送信する
                    if (m_Log != null)
                        m_Log.Trace(m_HostIpAddr, "DevReqSSL_Write");
                    // Writes only while the socket is still connected and there is something to
                    // send; a write failure is logged, and the code goes on to the Connection
                    // header check.
                    if ((m_ClientSocket != null) && (m_ClientSocket.Connected == true)
                        && (response != null) && (response.Length > 0) && (m_OpenSSLWrapper != null))
                    {
                        // The same static mutex as setup, so writes from different connections
                        // never overlap inside the wrapper.
                        m_Mutex.WaitOne();
                        try
                        {
                            try
                            {
                                m_OpenSSLWrapper.SSL_writeDX(ref m_OpenSSLWrapperData, response);
                            }
                            catch (Exception ex)
                            {
                                if (m_Log != null)
                                    m_Log.Error(m_HostIpAddr, ex.Message);
                            }
                        }
                        finally
                        {
                            m_Mutex.ReleaseMutex();
                        }
                    }

                    // requestがnullのときは通信相手が正規の手続きのを踏まずにソケットを閉じたと判断しているので、ループを抜ける。
                    if (request != null)
                    {
                        // リクエストのヘッダを取得
                        string recvedHeader = string.Empty;
                        // The header is everything before the first blank line; a request without
                        // one gives an empty header, which below means keep-alive.
                        if (request.IndexOf("\r\n\r\n") > -1)
                            recvedHeader = request.Substring(0, request.IndexOf("\r\n\r\n"));

                        // ヘッダからConnectionのデータを取得
                        int intConn = recvedHeader.ToUpper().IndexOf("CONNECTION");
                        // Adding 11 skips "CONNECTION" and its colon. Without the header the
                        // connection stays open (HTTP/1.1 keep-alive).
                        string recvedData = intConn < 0 ? "" : recvedHeader.Substring(intConn + 11);

                        // 次の改行文字列までのデータを取得
                        int intEndCR = recvedData.IndexOf("\r\n");
                        // Example: the header "Host: a\r\nConnection: close\r\nX: y" gives
                        // recvedData " close\r\nX: y" and intEndCR 6, and the slice " close"
                        // contains CLOSE, which ends the loop.
                        if (intEndCR < 0)
                            intEndCR = recvedData.Length;       // もし改行文字列がなかったら、残りすべてを改行文字列とみなす。

                        // ヘッダからConnectionのデータを取得
                        if (recvedData.Substring(0, intEndCR).ToUpper().IndexOf("CLOSE") != -1)
                        {
                            if (m_Log != null)
                                m_Log.Trace(m_HostIpAddr, "ReceiveEvent m_NotKeepAliveTimeout = false");
                            m_NotKeepAliveTimeout = false;
                        }
                        else
                        {
                            // Any other value, including keep-alive or an empty one, keeps the
                            // connection open for the next request.
                            m_NotKeepAliveTimeout = true;
                            if (m_Log != null)
                                m_Log.Trace(m_HostIpAddr, "ReceiveEvent m_NotKeepAliveTimeout = true");
                        }
                    }
                    else
                    {
                        if (m_Log != null)
                            m_Log.Trace(m_HostIpAddr, "ReceiveEvent request is null. loop break");
                        // Breaking here also leads to the outer finally, so the SSL session and
                        // socket are closed.
                        break;
                    }
                }

            }
            finally
            {
                if (m_Log != null)
                    m_Log.Trace(m_HostIpAddr, "ReceiveEvent finally");

                if (m_Log != null)
                    m_Log.Trace(m_HostIpAddr, "<- public virtual void ReceiveEvent(IAsyncResult ar)");

                // The SSL shutdown runs before the socket is closed, while the connection is still
                // open; each method clears its field, so a repeated call does nothing.
                SSL_Shutdown();
                Socket_Close();
            }
        }

        #region SSL通信用メソッド

        // ソケットのクローズ
        public void Socket_Close()
        {
            if (m_ClientSocket != null)
            {
                if (m_Log != null)
                    m_Log.Trace(m_HostIpAddr, "Socket_Close(" + (int)m_ClientSocket.Handle + ")");
                try
                {
                    // Shutdown is attempted only while the socket is connected; Close runs either
                    // way.
                    if (m_ClientSocket.Connected)
                    {
                        m_ClientSocket.Shutdown(System.Net.Sockets.SocketShutdown.Both);
                    }
                    m_ClientSocket.Close();
                    // Clearing the field makes later calls skip the close; on a SocketException
                    // the field stays set and the error is only traced.
                    m_ClientSocket = null;
                }
                catch (System.Net.Sockets.SocketException e)
                {
                    if (m_Log != null)
                    {
                        m_Log.Trace(m_HostIpAddr, "DevReqSSL.Socket_Close() catch Exception", e);
                    }
                }
            }
        }

        public void SSL_Shutdown()
        {
            // Acts only when setup created session data, and clears that data afterwards, so the
            // shutdown and ClearMemory run once per session.
            if (m_OpenSSLWrapperData != null)
            {
                m_OpenSSLWrapper.SSL_shutdown(ref m_OpenSSLWrapperData);
                m_OpenSSLWrapper.ClearMemory();
                m_OpenSSLWrapperData = null;
            }
        }
        #endregion
    }
}

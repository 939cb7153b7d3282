/*
 * Defines three mutable state holders that carry per-operation settings for device discovery: one
 * for receiving, one for SNMP sends and one for UPnP sends. Each constructor fills in defaults,
 * and every property reads and writes its backing field directly with no checks. The receive
 * object also carries a socket, a buffer, a remote endpoint and an optional ManualResetEvent.
 * Apart from the freshly allocated buffer, these are null until a caller supplies them.
 */
using System;
using System.Threading;
using System.Net.Sockets;
using System.Net;
using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.IO;

namespace DRADEVIO.OpenAPISDK.BaseLayer.Discovery
{
    // 受信時に必要になるパラメータをセットするクラス。
    internal class ReceiveStateObject
    {
        private Socket m_Socket;
        /// <summary>
        /// A public field with no property wrapper, not set by the constructor, so it is null until
        /// assigned.
        /// </summary>
        public EndPoint m_tempRemoteEP;
        private byte[] m_Buffer;
        private int m_BufferSize;
        private string m_CommunityName;
        private string m_UserName;
        private string m_ContextName;
        private bool m_ImmediatelyReport;
        private bool m_IsVerison3;
        private ManualResetEvent m_MREvent;
        private int m_SessionTimeout;
        private int m_RetryCount;

        public ReceiveStateObject()
        {
            m_Socket = null;
            // Each instance gets its own 1024-byte buffer, and BufferSize starts equal to its
            // length; assigning Buffer later does not change BufferSize, so the two have to be set
            // together.
            m_Buffer = new byte[1024];
            m_BufferSize = m_Buffer.Length;
            m_CommunityName = "";
            m_UserName = "";
            m_ContextName = "";
            m_ImmediatelyReport = false;	//即時送信
            // MREvent stays null unless a caller assigns one, so code that reads it has to handle
            // null.
            m_MREvent = null;
            // SessionTimeout defaults to 1000 and RetryCount to 3; IsVerison3 is not set here and
            // starts false.
            m_SessionTimeout = 1000;
            m_RetryCount = 3;
        }

        public Socket Socket
        {
            get { return m_Socket; }
            set { m_Socket = value; }
        }
        public byte[] Buffer
        {
            get { return m_Buffer; }
            set { m_Buffer = value; }
        }
        public int BufferSize
        {
            get { return m_BufferSize; }
            set { m_BufferSize = value; }
        }
        public string CommunityName
        {
            get { return m_CommunityName; }
            set { m_CommunityName = value; }
        }
        public string UserName
        {
            get { return m_UserName; }
            set { m_UserName = value; }
        }
        public string ContextName
        {
            get { return m_ContextName; }
            set { m_ContextName = value; }
        }
        public bool ImmediatelyReport
        {
            get { return m_ImmediatelyReport; }
            set { m_ImmediatelyReport = value; }
        }
        public bool IsVerison3
        {
            get { return m_IsVerison3; }
            set { m_IsVerison3 = value; }
        }
        public ManualResetEvent MREvent
        {
            get { return m_MREvent; }
            set { m_MREvent = value; }
        }
        public int SessionTimeout
        {
            get { return m_SessionTimeout; }
            set { m_SessionTimeout = value;}
        }
        public int RetryCount
        {
            get { return m_RetryCount; }
            set { m_RetryCount = value;}
        }
    }
    
    // SNMPでの送信時に送信先の情報等をセットするクラス。
    internal class SnmpSendStateObject
    {
        /// <summary>
        /// These fields are public and also wrapped by properties, so both routes change the same
        /// value.
        /// </summary>
        public string m_BroadCastAddress;
        public string m_CommunityName;
        public string m_UserName;
        public string m_ContextName;
        public bool m_ImmediatelyReport;

        public SnmpSendStateObject()
        {
            // Every string starts empty rather than null, so callers can read them without a null
            // check.
            m_BroadCastAddress = "";
            m_CommunityName = "";
            m_UserName = "";
            m_ContextName = "";
            m_ImmediatelyReport = false;
        }

        public string BroadCastAddress
        {
            get { return m_BroadCastAddress; }
            set { m_BroadCastAddress = value; }
        }
        public string CommunityName
        {
            get { return m_CommunityName; }
            set { m_CommunityName = value; }
        }
        public string UserName
        {
            get { return m_UserName; }
            set { m_UserName = value; }
        }
        public string ContextName
        {
            get { return m_ContextName; }
            set { m_ContextName = value; }
        }
        public bool ImmediatelyReport
        {
            get { return m_ImmediatelyReport; }
            set { m_ImmediatelyReport = value; }
        }
    }

    // UPnPでの送信時に送信先の情報等をセットするクラス。
    internal class UpnpSendStateObject
    {
        private int m_Ttl;
        private int m_Timeout;
        private bool m_ImmediatelyReport;
        private bool m_IPv6_SiteLocal;
        private bool m_IPv6_LinkLocal;

        public UpnpSendStateObject()
        {
            // Ttl and Timeout start at 0; the two IPv6 flags are not set here and start false.
            m_Ttl = 0;
            m_Timeout = 0;
            m_ImmediatelyReport = false;
        }

        // Increase ttl
        public int Ttl
        {
            get { return m_Ttl; }
            set { m_Ttl = value; }
        }

        // timeout second wait
        public int Timeout
        {
            get { return m_Timeout; }
            set { m_Timeout = value; }
        }

        // Immediately report
        public bool ImmediatelyReport
        {
            get { return m_ImmediatelyReport; }
            set { m_ImmediatelyReport = value; }
        }

        public bool IPv6_SiteLocal
        {
            get { return m_IPv6_SiteLocal; }
            set { m_IPv6_SiteLocal = value; }
        }

        public bool IPv6_LinkLocal
        {
            get { return m_IPv6_LinkLocal; }
            set { m_IPv6_LinkLocal = value; }
        }
    }
}

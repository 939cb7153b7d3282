using System;
using System.ComponentModel;

namespace DRADEVIO.OpenAPISDK.OpenSSLNET
{
    /// <summary>
    /// OpenSSLエラーコード。
    /// </summary>
    public class openSsl_Error_Define
    {
        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        public openSsl_Error_Define()
        {
            setDefaultValue();
        }
        /// <summary>
        /// Constructor.
        /// </summary>
        public openSsl_Error_Define(System.Type typErr)
        {
            // The enum type passed in supplies the codes by member name; every listed name must
            // exist or ConvertFromString throws.
            TypeConverter cv = TypeDescriptor.GetConverter(typErr);

            if (typErr.IsEnum)
            {
                // SSL error code
                m_Val_SSL_ERROR_NONE =(long)cv.ConvertFromString("SSL_ERROR_NONE");
                m_Val_SSL_ERROR_SSL = (long)cv.ConvertFromString("SSL_ERROR_SSL");
                m_Val_SSL_ERROR_WANT_READ = (long)cv.ConvertFromString("SSL_ERROR_WANT_READ");
                m_Val_SSL_ERROR_WANT_WRITE = (long)cv.ConvertFromString("SSL_ERROR_WANT_WRITE");
                m_Val_SSL_ERROR_WANT_X509_LOOKUP = (long)cv.ConvertFromString("SSL_ERROR_WANT_X509_LOOKUP");
                m_Val_SSL_ERROR_SYSCALL = (long)cv.ConvertFromString("SSL_ERROR_SYSCALL");
                m_Val_SSL_ERROR_ZERO_RETURN = (long)cv.ConvertFromString("SSL_ERROR_ZERO_RETURN");
                m_Val_SSL_ERROR_WANT_CONNECT = (long)cv.ConvertFromString("SSL_ERROR_WANT_CONNECT");
            }
            else
            {
                // SSL error code
                setDefaultValue();
            }
        }
        #endregion

        #region Public properties
        /// <summary>
        /// <para>SSL OK error code.V[0x00].</para>
        /// <para>SSL処理成功のエラーコード。</para>
        /// </summary>
        public long SslErrorNone
        {
            // These codes come from the enum when one is given, otherwise from the fixed values in
            // setDefaultValue.
            get { return m_Val_SSL_ERROR_NONE; }
        }
        /// <summary>
        /// <para>SSL error code.V[0x01].</para>
        /// <para>SSLエラー。</para>
        /// </summary>
        public long SslErrorSSL
        {
            get { return m_Val_SSL_ERROR_SSL; }
        }

        /// <summary>
        /// <para>SSL read error code.V[0x02].</para>
        /// <para>SSL_readができるようにSSlHandleが処理待ちしました。
        /// ネットワークバッファに保存されているデータがありますので、 再度SSL_readを呼ぶ必要があります。</para>
        /// </summary>
        public long SslErrorWantRead
        {
            get { return m_Val_SSL_ERROR_WANT_READ; }
        }
        /// <summary>
        /// <para>SSL write error code.V[0x03].</para>
        /// <para>SSlHandleはベースの下位レベルI/Oの読み込みまたは書き込みを行うことが必要とされています。 既存の読取りまたは書込みの結果、それはそうblocking はI/O停止sincceを要求します。 ソケットがblockingであったら、SSL_read（）/SSL_write（）関数が戻ってからすぐ、書くことができます。</para>
        /// </summary>
        public long SslErrorWantWrite
        {
            get { return m_Val_SSL_ERROR_WANT_WRITE; }
        }
        /// <summary>
        /// <para>SSL lookup the incomple action error code.V[0x04].</para>
        /// <para>X509でルックアップコールバックが不完全なアクションを要求した。</para>
        /// </summary>
        public long SslErrorWantX509Lookup
        {
            get { return m_Val_SSL_ERROR_WANT_X509_LOOKUP; }
        }
        /// <summary>
        /// <para>SSl read action is finish.V[0x06].</para>
        /// </summary>
        public long SslErrorZeroReturn
        {
            get { return m_Val_SSL_ERROR_ZERO_RETURN; }
        }
        /// <summary>
        /// <para>SSL error that syscall error occurred.V[0x05].</para>
        /// <para>The error SSL_handles knows the non mistake syscall mistake deducing.</para>
        /// <para>syscallの誤りが推論している非誤りSSL_handlesがわかるエラー。</para>
        /// </summary>
        public long SslErrorSyscall
        {
            get { return m_Val_SSL_ERROR_SYSCALL; }
        }
        /// <summary>
        /// <para>SSL WantConnect error.V[0x07].</para>
        /// <para>The operation could not be completed. Nevertheless it should be retried latert.</para>
        /// <para>操作を完了することができませんでした。 にもかかわらず後にそれをやり直すべきです。</para>
        /// </summary>
        public long SslErrorWantConnect
        {
            get { return m_Val_SSL_ERROR_WANT_CONNECT; }
        }

        #endregion

        #region メソッド
        /// <summary>
        /// <para>Set the default value of this class.</para>
        /// <para>クラス内の値の初期設定。</para>
        /// </summary>
        private void setDefaultValue()
        {            
            // Default codes 0 to 7, with SYSCALL at 5 and ZERO_RETURN at 6.
            m_Val_SSL_ERROR_NONE = 0x00;
            m_Val_SSL_ERROR_SSL = 0x01;
            m_Val_SSL_ERROR_WANT_READ = 0x02;
            m_Val_SSL_ERROR_WANT_WRITE = 0x03;
            m_Val_SSL_ERROR_WANT_X509_LOOKUP = 0x04;
            m_Val_SSL_ERROR_SYSCALL = 0x05;
            m_Val_SSL_ERROR_ZERO_RETURN = 0x06;
            m_Val_SSL_ERROR_WANT_CONNECT = 0x07;
        }
        #endregion

        #region Private variable

        // OpenSSL error code
        // SSL error code
        private long m_Val_SSL_ERROR_NONE;                // 0x00
        private long m_Val_SSL_ERROR_SSL;                 // 0x01
        private long m_Val_SSL_ERROR_WANT_READ;           // 0x02
        private long m_Val_SSL_ERROR_WANT_WRITE;          // 0x03
        private long m_Val_SSL_ERROR_WANT_X509_LOOKUP;    // 0x04
        private long m_Val_SSL_ERROR_SYSCALL;             // 0x05
        private long m_Val_SSL_ERROR_ZERO_RETURN;         // 0x06
        private long m_Val_SSL_ERROR_WANT_CONNECT;        // 0x07

        #endregion
    }
}

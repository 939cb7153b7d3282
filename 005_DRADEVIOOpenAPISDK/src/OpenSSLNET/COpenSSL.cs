/*
 * Exposes OpenSSL's C functions to managed code through P/Invoke and adds two helpers. One seeds
 * OpenSSL's random generator from .NET's cryptographic generator; the other turns a certificate
 * verification result into a readable message. The declarations are thin: callers pass and receive
 * raw pointers for SSL, SSL_CTX and X509 objects and must pair each new with its free.
 * Verification text comes from a static table that create_verify_table builds, and verify_ssl
 * returns null until that call has run, so the table must be built first.
 */
using System;
using System.IO;
using System.Text;
using System.Runtime.InteropServices;
using System.Security.Cryptography;


namespace DRADEVIO.OpenAPISDK.OpenSSLNET
{
    /// <summary>
    /// All members are static, so error_table is one table shared across the process, and each call
    /// to create_verify_table replaces it with a fresh array. Buffers given to SSL_read, SSL_peek
    /// and SSL_write are raw pointers to unmanaged memory of at least num bytes; a return above 0
    /// is a byte count, and otherwise SSL_get_error gives the reason. A VERIFY_CALLBACK handed to
    /// SSL_CTX_set_verify must stay referenced from managed code for as long as the context may
    /// call it, or the garbage collector can collect the delegate.
    /// </summary>
    public class COpenSSL
    {
        /// <summary>
        /// Library name for the crypto exports. The loader adds the platform's extension, for
        /// example libeay32.dll on Windows. The file is resolved at the first call, where a missing
        /// library throws DllNotFoundException and a missing export throws
        /// EntryPointNotFoundException.
        /// </summary>
        private const string Libeay = "libeay32";
        /// <summary>
        /// Library name for the TLS exports. Three declarations keep a C# name but bind a different
        /// export through EntryPoint: SSLv23_method calls TLS_method, SSL_cipher_get_version calls
        /// SSL_CIPHER_get_version, and SSL_get_peer_certificate calls SSL_get1_peer_certificate,
        /// whose result is a new reference the caller releases with X509_free. String arguments are
        /// marshalled as ANSI by default. Returned const char pointers, such as the one from
        /// OBJ_nid2sn, belong to the library, so read them with Marshal.PtrToStringAnsi and do not
        /// free them.
        /// </summary>
        private const string Ssleay = "ssleay32";

        /// <summary>
        /// Seeds OpenSSL's generator with bytes from RandomNumberGenerator. The count is the size
        /// of a short, which Marshal.SizeOf reports as 2, so RAND_seed receives 2 bytes.
        /// </summary>
        public static void seed_prng()
        {
            RandomNumberGenerator r = RandomNumberGenerator.Create();
            int sizeof_short = Marshal.SizeOf(typeof(short));

            // rv holds the managed random bytes, which are then copied one at a time into
            // unmanaged memory because RAND_seed takes a raw pointer.
            byte[] rv = new byte[sizeof_short];
            r.GetBytes(rv);

            // pq keeps the start of the block for RAND_seed while tmp walks forward through it.
            IntPtr pq = Marshal.AllocHGlobal(sizeof_short);
            IntPtr tmp = pq;
            for (int i = 0; i < sizeof_short; i++)
            {
                // Each byte is boxed and written as a one-byte structure at tmp, and tmp then
                // advances by Marshal.SizeOf(byte), which is 1. With 2 bytes, rv[0] lands at pq
                // and rv[1] at pq + 1.
                Marshal.StructureToPtr(rv[i], tmp, false);
                tmp = (IntPtr)((long)tmp + Marshal.SizeOf(typeof(byte)));
            }

            // The length must match the bytes written, because OpenSSL reads num bytes starting at
            // buf.
            RAND_seed(pq, sizeof_short);
        }


        /* undocumented method */


        //EXPORT void RAND_seed(const void *buf, int num);
        [DllImport(Libeay)]
        public static extern void RAND_seed(IntPtr buf, int num);

        //EXPORT void RAND_add(const void *buf, int num, double entropy);
        [DllImport(Libeay)]
        public static extern void RAND_add(IntPtr buf, int num, double entropy);

        //EXPORT int RAND_status(void);
        [DllImport(Libeay)]
        public static extern int RAND_status();

        //EXPORT int RAND_poll(void);
        [DllImport(Libeay)]
        public static extern int RAND_poll();

        //EXPORT const char *OBJ_nid2sn(int n);
        [DllImport(Libeay)]
        public static extern IntPtr OBJ_nid2sn(int n);

        //EXPORT int OBJ_obj2nid(const ASN1_OBJECT *o);
        [DllImport(Libeay)]
        public static extern int OBJ_obj2nid(IntPtr asn1_object);

        //EXPORT void ERR_remove_state(unsigned long pid);
        [DllImport(Libeay)]
        public static extern void ERR_remove_state(UInt64 pid);

        /* undocumented method end */

        //EXPORT ENGINE_cleanup(void);
        [DllImport(Libeay)]
        public static extern void ENGINE_cleanup();

        //EXPORT void CONF_modules_unload(int all);
        [DllImport(Libeay)]
        public static extern void CONF_modules_unload(int all);

        //EXPORT void 	CRYPTO_cleanup_all_ex_data(void);
        [DllImport(Libeay)]
        public static extern void CRYPTO_cleanup_all_ex_data();

        //EXPORT void 	ERR_clear_error(void);
        [DllImport(Libeay)]
        public static extern void ERR_clear_error();

        //EXPORT SSL *	SSL_new(SSL_CTX *ctx);
        [DllImport(Ssleay)]
        public static extern IntPtr SSL_new(IntPtr ctx);

        //EXPORT SSL_METHOD *	SSLv23_method(void);
        [DllImport(Ssleay, EntryPoint = "TLS_method")]
        public static extern IntPtr SSLv23_method();
        //EXPORT int	SSL_set_fd(SSL *s, int fd);
        [DllImport(Ssleay)]
        public static extern int SSL_set_fd(IntPtr ssl, int fd);
        //EXPORT STACK_OF(SSL_CIPHER) *	SSL_get_ciphers(const SSL *s);
        [DllImport(Ssleay)]
        public static extern IntPtr SSL_get_ciphers(IntPtr ssl);
        //EXPORT int 	SSL_set_cipher_list(SSL *s,const char *str);
        [DllImport(Ssleay)]
        public static extern int SSL_set_cipher_list(IntPtr s, String str);
        //EXPORT char *	SSL_cipher_get_version(const SSL_CIPHER *c);
        [DllImport(Ssleay, EntryPoint = "SSL_CIPHER_get_version")]
        public static extern IntPtr SSL_cipher_get_version(IntPtr c);
        //EXPORT X509 *	SSL_get_peer_certificate(const SSL *s);
        [DllImport(Ssleay, EntryPoint = "SSL_get1_peer_certificate")]
        public static extern IntPtr SSL_get_peer_certificate(IntPtr ssl);

        //EXPORT int	SSL_accept(SSL *s);
        [DllImport(Ssleay)]
        public static extern int SSL_accept(IntPtr ssl);
        //EXPORT int	SSL_connect(SSL *s);
        [DllImport(Ssleay)]
        public static extern int SSL_connect(IntPtr ssl);
        //EXPORT int	SSL_read(SSL *s,void *buf,int num);
        [DllImport(Ssleay)]
        public static extern int SSL_read(IntPtr ssl, IntPtr buf, int num);
        //EXPORT int	SSL_peek(SSL *s,void *buf,int num);
        [DllImport(Ssleay)]
        public static extern int SSL_peek(IntPtr ssl, IntPtr buf, int num);
        //EXPORT int	SSL_write(SSL *s,const void *buf,int num);
        [DllImport(Ssleay)]
        public static extern int SSL_write(IntPtr ssl, IntPtr buf, int num);
        //EXPORT long	SSL_ctrl(SSL *s,int cmd,long larg,void *parg);
        [DllImport(Ssleay)]
        public static extern int SSL_ctrl(IntPtr ssl, int cmd, int larg, String parg);
        //EXPORT int	SSL_get_error(const SSL *s,int ret_code);
        [DllImport(Ssleay)]
        public static extern int SSL_get_error(IntPtr ssl, int ret_code);
        //EXPORT long	SSL_get_verify_result(const SSL *ssl);
        [DllImport(Ssleay)]
        public static extern int SSL_get_verify_result(IntPtr ssl);
        //EXPORT int	SSL_shutdown(SSL *s);
        [DllImport(Ssleay)]
        public static extern int SSL_shutdown(IntPtr ssl);
        //EXPORT void	SSL_free(SSL *ssl);
        [DllImport(Ssleay)]
        public static extern void SSL_free(IntPtr ssl);

        //EXPORT X509 * X509_new(void);
        [DllImport(Libeay)]
        public static extern IntPtr X509_new();
        //EXPORT void 	X509_free(X509 *a);
        [DllImport(Libeay)]
        public static extern void X509_free(IntPtr a);
        /// <summary>
        /// Returns the certificate's subject name as a pointer into the X509 object. It stays valid
        /// only while that certificate is alive and must not be freed; pass it to X509_NAME_oneline
        /// to get text, with a StringBuilder whose capacity is at least size.
        /// </summary>
        [DllImport(Libeay)]
        public static extern IntPtr X509_get_subject_name(IntPtr x509);
        /// <summary>
        /// The same ownership rule as the subject name applies: the issuer pointer lives inside the
        /// X509 object.
        /// </summary>
        [DllImport(Libeay)]
        public static extern IntPtr X509_get_issuer_name(IntPtr x509);
        //EXPORT char * X509_NAME_oneline(X509_NAME *a,char *buf,int size);
        [DllImport(Libeay)]
        public static extern IntPtr X509_NAME_oneline(IntPtr x509_name, StringBuilder buf, int size);
        //EXPORT int X509_get_ext_count(X509 *x);
        [DllImport(Libeay)]
        public static extern int X509_get_ext_count(IntPtr x509);
        //EXPORT X509_EXTENSION * X509_get_ext(X509 *x,int loc);
        [DllImport(Libeay)]
        public static extern IntPtr X509_get_ext(IntPtr x509, int loc);
        //EXPORT ASN1_OBJECT * X509_EXTENSION_get_object(X509_EXTENSION *ex);
        [DllImport(Libeay)]
        public static extern IntPtr X509_EXTENSION_get_object(IntPtr x509_ext);
        //EXPORT X509V3_EXT_METHOD * X509V3_EXT_get(X509_EXTENSION *ext);
        [DllImport(Libeay)]
        public static extern IntPtr X509V3_EXT_get(IntPtr x509_ext);



        //EXPORT int	SSL_library_init(void );
        [DllImport(Ssleay)]
        public static extern int SSL_library_init();
        //EXPORT void	SSL_load_error_strings(void );
        [DllImport(Ssleay)]
        public static extern void SSL_load_error_strings();
        //EXPORT void ERR_free_strings(void );
        [DllImport(Libeay)]
        public static extern void ERR_free_strings();
        //EXPORT void EVP_cleanup(void);
        [DllImport(Libeay)]
        public static extern void EVP_cleanup();

        //EXPORT int SSL_CTX_use_certificate_file(SSL_CTX *ctx, const char *file, int type);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_use_certificate_file(IntPtr ssl_ctx, string file, int type);
        //EXPORT int SSL_CTX_check_private_key(const SSL_CTX *ctx);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_check_private_key(IntPtr ssl_ctx);

        //EXPORT int	SSL_get_shutdown(const SSL *ssl);
        [DllImport(Ssleay)]
        public static extern int SSL_get_shutdown(IntPtr ssl);
        //EXPORT int	SSL_clear(SSL *s);
        [DllImport(Ssleay)]
        public static extern int SSL_clear(IntPtr ssl);
        //EXPORT SSL_CTX *SSL_CTX_new(SSL_METHOD *meth);
        [DllImport(Ssleay)]
        public static extern IntPtr SSL_CTX_new(IntPtr meth);
        //EXPORT int SSL_CTX_load_verify_locations(SSL_CTX *ctx, const char *CAfile, const char *CApath);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_load_verify_locations(IntPtr ctx, String CAfile, String CApath);
        //EXPORT int SSL_CTX_set_default_verify_paths(SSL_CTX *ctx);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_set_default_verify_paths(IntPtr ctx);
        //EXPORT int SSL_CTX_use_certificate_chain_file(SSL_CTX *ctx, const char *file);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_use_certificate_chain_file(IntPtr ctx, String file);
        //EXPORT int SSL_CTX_use_PrivateKey_file( SSL_CTX *ctx, const char *file,int type);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_use_PrivateKey_file(IntPtr ctx, String file, int type);
        //EXPORT void SSL_CTX_set_verify(SSL_CTX *ctx,int mode, int (*verify_callback)(int, X509_STORE_CTX *));
        [DllImport(Ssleay)]
        public static extern void SSL_CTX_set_verify(IntPtr ctx, int mode, VERIFY_CALLBACK callback);
        //EXPORT void SSL_CTX_set_verify_depth(SSL_CTX *ctx,int depth);
        [DllImport(Ssleay)]
        public static extern void SSL_CTX_set_verify_depth(IntPtr ctx, int depth);
        //EXPORT long	SSL_CTX_ctrl(SSL_CTX *ctx,int cmd, long larg, char *parg);
        [DllImport(Ssleay)]
        public static extern int SSL_CTX_ctrl(IntPtr ctx, int cmd, int larg, String parg);
        //EXPORT void SSL_CTX_free(SSL_CTX *);
        [DllImport(Ssleay)]
        public static extern void SSL_CTX_free(IntPtr ctx);


        /*
         *  Verify
         */
        static public SSLError[] error_table;
        /// <summary>
        /// Builds the lookup from verification result codes to a short message and a detailed
        /// message. Slots 0 to 30 hold codes 2 to 32 in order, so slot = code - 2 for those, and
        /// slot 31 holds code 50. Codes 0 and 1 have no entry, nor does any code not written here,
        /// and verify_ssl turns such codes into null.
        /// </summary>
        static public void create_verify_table()
        {
            // The size is fixed at 32 slots to match the entries written below. Adding a code
            // means growing this size, or the extra index throws IndexOutOfRangeException.
            error_table = new SSLError[32];

            // Each entry sets result_code first. verify_ssl matches on that field, not on the slot
            // index, so the order here does not affect lookup.
            error_table[0].result_code = 2;
            error_table[0].ssl_error = "unable to get issuer certificate. ";
            error_table[0].ssl_errordetail = "the issuer certificate could not be found: this occurs if the issuer certificate of an untrusted certificate cannot be found.";
            error_table[1].result_code = 3;
            error_table[1].ssl_error = "unable to get certificate CRL. ";
            error_table[1].ssl_errordetail = "the CRL of a certificate could not be found. Unused.";
            error_table[2].result_code = 4;
            error_table[2].ssl_error = "unable to decrypt certificate's signature";
            error_table[2].ssl_errordetail = "the certificate signature could not be decrypted. This means that the actual signature value could not be determined rather than it not matching the expected value; this is only meaningful for RSA keys";
            error_table[3].result_code = 5;
            error_table[3].ssl_error = "unable to decrypt CRL's signature";
            error_table[3].ssl_errordetail = "the CRL signature could not be decrypted: this means that the actual signature value could not be determined rather than it not matching the expected value. Unused.";
            error_table[4].result_code = 6;
            error_table[4].ssl_error = "unable to decode issuer public key";
            error_table[4].ssl_errordetail = "the public key in the certificate SubjectPublicKeyInfo could not be read";
            error_table[5].result_code = 7;
            error_table[5].ssl_error = "certificate signature failure";
            error_table[5].ssl_errordetail = "the signature of the certificate is invalid";
            error_table[6].result_code = 8;
            error_table[6].ssl_error = "CRL signature failure";
            error_table[6].ssl_errordetail = "the signature of the certificate is invalid. Unused";
            // Codes 9, 10, 17 and 28 carry Japanese text in ssl_error, so the language of the
            // message returned depends on the code.
            error_table[7].result_code = 9;
            error_table[7].ssl_error = "証明書の有効期限が未来日付";
            error_table[7].ssl_errordetail = "証明書が有効になる開始日付にまだ達していません。時刻設定がおかしくない?";
            error_table[8].result_code = 10;
            error_table[8].ssl_error = "証明書の有効期限切れ";
            error_table[8].ssl_errordetail = "証明書が古いす";
            error_table[9].result_code = 11;
            error_table[9].ssl_error = "CRL is not yet valid";
            error_table[9].ssl_errordetail = "the CRL is not yet valid. Unused.";
            error_table[10].result_code = 12;
            error_table[10].ssl_error = "CRL has expired";
            error_table[10].ssl_errordetail = "the CRL has expired. Unused.";
            error_table[11].result_code = 13;
            error_table[11].ssl_error = "format error in certificate's notBefore field";
            error_table[11].ssl_errordetail = "the certificate notBefore field contains an invalid time";
            error_table[12].result_code = 14;
            error_table[12].ssl_error = "format error in certificate's notAfter field";
            error_table[12].ssl_errordetail = "the certificate notAfter field contains an invalid time.";
            error_table[13].result_code = 15;
            error_table[13].ssl_error = "format error in CRL's lastUpdate field";
            error_table[13].ssl_errordetail = "the CRL lastUpdate field contains an invalid time. Unused.";
            error_table[14].result_code = 16;
            error_table[14].ssl_error = "format error in CRL's nextUpdate field";
            error_table[14].ssl_errordetail = "the CRL nextUpdate field contains an invalid time. Unused.";
            error_table[15].result_code = 17;
            error_table[15].ssl_error = "メモリ不足";
            error_table[15].ssl_errordetail = "メモリを確保できませんでした。このエラーは発生するべきではありません。";
            error_table[16].result_code = 18;
            error_table[16].ssl_error = "self signed certificate";
            error_table[16].ssl_errordetail = "the passed certificate is self signed and the same certificate cannot be found in the list of trusted certificates.";
            error_table[17].result_code = 19;
            error_table[17].ssl_error = "self signed certificate in certificate chain";
            error_table[17].ssl_errordetail = "the certificate chain could be built up using the untrusted certificates but the root could not be found locally.";
            error_table[18].result_code = 20;
            error_table[18].ssl_error = "unable to get local issuer certificate";
            error_table[18].ssl_errordetail = "the issuer certificate of a locally looked up certificate could not be found. This normally means the list of trusted certificates is not complete.";
            error_table[19].result_code = 21;
            error_table[19].ssl_error = "unable to verify the first certificate";
            error_table[19].ssl_errordetail = "no signatures could be verified because the chain contains only one certificate and it is not self signed.";
            error_table[20].result_code = 22;
            error_table[20].ssl_error = "certificate chain too long";
            error_table[20].ssl_errordetail = "the certificate chain length is greater than the supplied maximum depth. Unused.";
            error_table[21].result_code = 23;
            error_table[21].ssl_error = "certificate revoked";
            error_table[21].ssl_errordetail = "the certificate has been revoked. Unused.";
            error_table[22].result_code = 24;
            error_table[22].ssl_error = "invalid CA certificate";
            error_table[22].ssl_errordetail = "a CA certificate is invalid. Either it is not a CA or its extensions are not consistent with the supplied purpose.";
            error_table[23].result_code = 25;
            error_table[23].ssl_error = "path length constraint exceeded";
            error_table[23].ssl_errordetail = "the basicConstraints pathlength parameter has been exceeded.";
            error_table[24].result_code = 26;
            error_table[24].ssl_error = "unsupported certificate purpose";
            error_table[24].ssl_errordetail = "the supplied certificate cannot be used for the specified purpose.";
            error_table[25].result_code = 27;
            error_table[25].ssl_error = "certificate not trusted";
            error_table[25].ssl_errordetail = "the root CA is not marked as trusted for the specified purpose.";
            error_table[26].result_code = 28;
            error_table[26].ssl_error = "証明書が拒絶された";
            error_table[26].ssl_errordetail = "the root CA is marked to reject the specified purpose.";
            error_table[27].result_code = 29;
            error_table[27].ssl_error = "subject issuer mismatch";
            error_table[27].ssl_errordetail = "the current candidate issuer certificate was rejected because its subject name did not match the issuer name of the current certificate. Only displayed when the -issuer_checks option is set.";
            error_table[28].result_code = 30;
            error_table[28].ssl_error = "authority and subject key identifier mismatch";
            error_table[28].ssl_errordetail = "the current candidate issuer certificate was rejected because its subject key identifier was present and did not match the authority key identifier current certificate. Only displayed when the -issuer_checks option is set.";
            error_table[29].result_code = 31;
            error_table[29].ssl_error = "authority and issuer serial number mismatch";
            error_table[29].ssl_errordetail = "the current candidate issuer certificate was rejected because its issuer name and serial number was present and did not match the authority key identifier of the current certificate. Only displayed when the -issuer_checks option is set.";
            error_table[30].result_code = 32;
            error_table[30].ssl_error = "key usage does not include certificate signing";
            error_table[30].ssl_errordetail = "the current candidate issuer certificate was rejected because its keyUsage extension does not permit certificate signing.";
            // The last slot jumps from 32 to 50, so codes 33 to 49 have no text and give null.
            error_table[31].result_code = 50;
            error_table[31].ssl_error = "application verification failure";
            error_table[31].ssl_errordetail = "an application specific error. Unused.";
        }

        /// <summary>
        /// Reads the connection's verification result into errcode and returns the matching short
        /// message. It returns null when verification succeeded, when the code is not in the table,
        /// when ssl is zero or when the table was never built. The caller tells these null cases
        /// apart through errcode, which stays unchanged on the early return. Example: a result of
        /// 10 is found at slot 8, and its ssl_error is returned with errcode 10; a result of 1
        /// gives null with errcode 1.
        /// </summary>
        static public String verify_ssl(IntPtr /*SSL*/ ssl, ref int errcode)
        {
            // The check comes before the call into the library, so a zero handle never reaches
            // SSL_get_verify_result and an unbuilt table is never indexed.
            if (ssl == IntPtr.Zero || error_table == null)
            {
                return null;
            }
            // OpenSSL also reports 0 when the peer presented no certificate, so a zero here does
            // not by itself show that a certificate was checked.
            errcode = COpenSSL.SSL_get_verify_result(ssl);
            if (errcode != 0)
            {
                // Linear search over the 32 entries. The first entry whose result_code equals
                // errcode wins, and only its ssl_error is returned, not the detail text.
                for (int i = 0; i < error_table.Length; i++)
                {
                    if (error_table[i].result_code == errcode)
                    {
                        return error_table[i].ssl_error;
                    }
                }
            }
            // Reached both for code 0, which means success, and for a nonzero code with no entry,
            // so a null result alone does not mean verification passed.
            return null;
        }
    }
}

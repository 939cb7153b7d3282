using System;
using System.Runtime.InteropServices;

namespace DRADEVIO.OpenAPISDK.OpenSSLNET
{
	/// <summary>
	/// 証明書検証エラーの表の1項目
	/// </summary>
	public struct SSLError
	{
		public int result_code;
		public string ssl_error;
		public string ssl_errordetail;
	}

	/// <summary>
	/// int (*verify_callback)(int preverify_ok, X509_STORE_CTX *ctx)
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
	public delegate int VERIFY_CALLBACK(int preverify_ok, IntPtr x509_store_ctx);
}

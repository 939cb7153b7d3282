/*
 * The exception type the SDK throws to callers, carrying a message and optionally the underlying
 * cause.
 */
using System;

namespace DRADEVIO.OpenAPISDK.Common.SdkException
{
	/// <summary>
	/// SDK が呼び出し元に通知する例外
	/// </summary>
	public class SdkException : Exception
	{
		public SdkException(string message) : base(message)
		{
		}

		public SdkException(string message, Exception innerException) : base(message, innerException)
		{
		}
	}
}

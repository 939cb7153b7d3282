using System;
namespace TeldaDor
{
	/// <summary>
	/// FdBinDataDefault の概要の説明です。
	/// </summary>
	public class FdBinDataDefault
	{
		/// <summary>
		/// Holds the total byte size of the record, including this 4-byte field; it is recomputed
		/// from the current strings before every write.
		/// </summary>
		int length;
		string adminPwd;
		string openApiUserName;
		string openApiPwd;
		bool saveAdminPwd;
		bool saveOpenApiIdPwd;
		bool dataDefaultChk;

		public FdBinDataDefault() : this(null, false, null, null, false, false)
		{
		}
		/// <summary>
		/// Null strings are accepted here; their byte size comes from
		/// FdFileIO.GetStringByteArrayLength, so the default constructor produces a record with
		/// three null strings and all flags false.
		/// </summary>
		public FdBinDataDefault(string adminPwd, Boolean saveAdminPwd, String openApiUserName,
			String openApiPwd, Boolean saveOpenApiIdPwd, Boolean dataDefaultChk)
		{
			this.adminPwd = adminPwd;
			this.saveAdminPwd = saveAdminPwd;
			this.openApiUserName = openApiUserName;
			this.openApiPwd = openApiPwd;
			this.saveOpenApiIdPwd = saveOpenApiIdPwd;
			this.dataDefaultChk = dataDefaultChk;
		}
		
		public int Length
		{
			get{ return length; }
			set{ length = value; }
		}
		public String AdminPwd
		{
			get{ return adminPwd; }
			set{ adminPwd = value; }
		}
		public Boolean SaveAdminPwd
		{
			get{ return saveAdminPwd; }
			set{ saveAdminPwd = value; }
		}
		public String OpenApiUserName
		{
			get{ return openApiUserName; }
			set{ openApiUserName = value; }
		}
		public String OpenApiPwd
		{
			get{ return openApiPwd; }
			set{ openApiPwd = value; }
		}
		public Boolean SaveOpenApiIdPwd
		{
			get{ return saveOpenApiIdPwd; }
			set{ saveOpenApiIdPwd = value; }
		}
		public Boolean DataDefaultChk
		{
			get{ return dataDefaultChk; }
			set{ dataDefaultChk = value; }
		}
		/// <summary>
		/// Reads fields in the same order SetBinDataDefault writes them and advances offset past
		/// each one, so the two methods must change together.
		/// </summary>
		public void GetBinDataDefault(ref int offset, byte[] bt)
		{
			/// Length
			this.length = FdFileIO.GetInt32FromByte(ref offset, bt);
			/// Admin Password
			this.adminPwd = FdFileIO.GetStringFromByte(ref offset, bt);
			/// Save Admin Password
			this.saveAdminPwd = FdFileIO.GetBooleanFromByte(ref offset, bt);
			/// Open Api user name
			this.openApiUserName = FdFileIO.GetStringFromByte(ref offset, bt);
			/// Open Api Password
			this.openApiPwd = FdFileIO.GetStringFromByte(ref offset, bt);
			/// Save Open Api Password
			this.saveOpenApiIdPwd = FdFileIO.GetBooleanFromByte(ref offset, bt);
			/// Default data's check Chk
			this.dataDefaultChk = FdFileIO.GetBooleanFromByte(ref offset, bt);
		}

		/// <summary>
		/// Each string costs a 4-byte length prefix plus its encoded bytes, and each flag costs 1
		/// byte. With all three strings empty the total is 4 + 4 + 1 + 4 + 4 + 1 + 1 = 19.
		/// </summary>
		public void ResetBinDataDefaultLength()
		{
			/// Get length
			this.length = 4; // Length
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.adminPwd); // Admin Password
			this.length += 1; // Save Admin Password
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.openApiUserName); // Open Api user name
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.openApiPwd); // Open Api Password
			this.length += 1; // Save Open Api Password
			this.length += 1; // Default data's check Chk
		}
		/// <summary>
		/// Same sum as ResetBinDataDefaultLength, but also returns it, so a caller can size the
		/// buffer before SetBinDataDefault; both sums must stay in step with the field order.
		/// </summary>
		public int BinDataDefaultLength()
		{
			/// Get length
			this.length = 4; // Length
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.adminPwd); // Admin Password
			this.length += 1; // Save Admin Password
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.openApiUserName); // Open Api user name
			this.length += 4 + FdFileIO.GetStringByteArrayLength(this.openApiPwd); // Open Api Password
			this.length += 1; // Save Open Api Password
			this.length += 1; // Default data's check Chk
			return this.length;
		}
		/// <summary>
		/// The length is recomputed first so the stored prefix matches the strings actually
		/// written, even after a property setter has changed one of them.
		/// </summary>
		public void SetBinDataDefault(ref int offset, ref byte[] bt)
		{
			/// Get length
			ResetBinDataDefaultLength();
			/// Length
			FdFileIO.SetInt32ToByte(ref offset, ref bt, this.length);
			/// Admin Password
			FdFileIO.SetStringToByte(ref offset, ref bt, this.adminPwd);
			/// Save Admin Password
			FdFileIO.SetBooleanToByte(ref offset, ref bt, this.saveAdminPwd);
			/// Open Api user name
			FdFileIO.SetStringToByte(ref offset, ref bt, this.openApiUserName);
			/// Open Api Password
			FdFileIO.SetStringToByte(ref offset, ref bt, this.openApiPwd);
			/// Save Open Api Password
			FdFileIO.SetBooleanToByte(ref offset, ref bt, this.saveOpenApiIdPwd);
			/// Default data's check Chk
			FdFileIO.SetBooleanToByte(ref offset, ref bt, this.dataDefaultChk);
		}
	}
}

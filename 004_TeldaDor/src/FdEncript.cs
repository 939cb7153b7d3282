/*
 * Encrypts and decrypts strings, byte arrays and files with two separate schemes. EncryptAES and
 * DecryptAES use Rijndael with the static _Key (passed through bitConvert) and _IV. The string and
 * file methods use DES with a key and IV both derived from a key string by ResizeBytesArray, and
 * their shorter overloads default that string to fixedKey. Data written by one scheme can be read
 * back only by the matching method of the same scheme and key. All members are static, and the
 * private constructor keeps callers from creating instances.
 */
using System;
using System.Security.Cryptography;
using System.IO;

namespace TeldaDor
{
	/// <summary>
	/// 文字列の暗号化と、復号化を行うクラス
	/// </summary>
	public class FdEncript
	{
        /// <summary>
        /// Default key string for the one-argument string and file overloads; changing it leaves
        /// previously encrypted strings and files unreadable through those overloads.
        /// </summary>
        private static string fixedKey = "KEY_PLACEHOLDER";
        /// <summary>
        /// 32 bytes that bitConvert turns into a 256-bit Rijndael key for EncryptAES and
        /// DecryptAES; bitConvert also rewrites these bytes in place on each call.
        /// </summary>
        private static byte[] _Key = new byte[]
            {
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00
            };
        /// <summary>
        /// 16 bytes, matching Rijndael's default 128-bit block size, so it is accepted as the IV.
        /// </summary>
        private static byte[] _IV = new byte[]
            {
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00
            };

		/// <summary>
		/// コンストラクタ
		/// </summary>
		private FdEncript()
		{
		}

		/// <summary>
		/// キー文字列を固定にして文字列の暗号化を行う
		/// </summary>
		/// <param name="str">暗号化する文字列</param>
		/// <returns>暗号化後の文字列</returns>
		public static string EncryptString(string str)
		{
			return FdEncript.EncryptString(str, fixedKey);
		}

		// 暗号化
        // 入力パラメータ="バイト"
        // 戻り値="バイト"
        public static byte[] EncryptAES( byte[] bt )
        {
            byte[] plainStr = bt;

            // Rijndael defaults apply here: 128-bit blocks, CBC mode and PKCS7 padding. The output
            // length is the input length raised to the next multiple of 16, with a full extra
            // block when it already is one, e.g. 20 bytes become 32 and 16 bytes become 32.
            RijndaelManaged rijndael = new RijndaelManaged();

            byte[] resultStr;
            using( MemoryStream ms = new MemoryStream() )
            using( CryptoStream cs = new CryptoStream( ms, rijndael.CreateEncryptor( bitConvert(_Key), _IV ), CryptoStreamMode.Write ) )
            {
                cs.Write( plainStr, 0, plainStr.Length );
                // FlushFinalBlock writes the padded last block; ToArray must come after it or the
                // result would lack that block.
                cs.FlushFinalBlock();
                resultStr = ms.ToArray();
            }
            return resultStr;
        }


        /// <summary>
		/// キーを固定にして文字列の復号化を行う
		/// </summary>
		/// <param name="str">復号化する文字列</param>
		/// <returns>復号化後の文字列</returns>
		public static string DecryptString(string str)
		{
			return FdEncript.DecryptString(str, fixedKey);
		}

        // 復号
        // 入力パラメータ="バイト"
        // 戻り値="バイト"
        public static byte[] DecryptAES( byte[] bt )
        {
            byte[] titleStr = bt;

            RijndaelManaged rijndael = new RijndaelManaged();

            byte[] resultStr;
            using( MemoryStream ms = new MemoryStream() )
            using( CryptoStream cs = new CryptoStream( ms, rijndael.CreateDecryptor( bitConvert(_Key), _IV), CryptoStreamMode.Write ) )
            {
                cs.Write( titleStr, 0, titleStr.Length );
                // Completes decryption and removes the PKCS7 padding; input whose length is not a
                // multiple of 16 fails here.
                cs.FlushFinalBlock();
                resultStr = ms.ToArray();
            }
            return resultStr;
        }

        // テキスト暗号化
        // 入力パラメータ="文字列"
        // 戻り値="文字列"
        public static string EncryptString( string str, string key )
        {
            // Text becomes UTF-8 bytes here and DecryptString reads it back as UTF-8, so both
            // sides must keep the same encoding.
            byte[] plainStr = System.Text.Encoding.UTF8.GetBytes( str );

            DESCryptoServiceProvider des = new DESCryptoServiceProvider();
            //共有鍵
            byte[] pwdBytes = System.Text.Encoding.UTF8.GetBytes( key );
            des.Key = FdEncript.ResizeBytesArray(pwdBytes, des.Key.Length);
            // Key and IV come from the same pwdBytes resized to the same 8-byte length, so for DES
            // they are identical.
            des.IV = FdEncript.ResizeBytesArray(pwdBytes, des.IV.Length);

            //暗号化する
            MemoryStream msEncrypt = new MemoryStream();

            ICryptoTransform desdecrypt = des.CreateEncryptor();

            CryptoStream cryptStream = new CryptoStream(
                msEncrypt, desdecrypt, CryptoStreamMode.Write);
            cryptStream.Write(plainStr, 0, plainStr.Length);
            // Without FlushFinalBlock the padded last block would not reach msEncrypt before
            // ToArray.
            cryptStream.FlushFinalBlock();

            //バイト配列に変換する
            byte[] resultStr = msEncrypt.ToArray();

            //閉じる
            cryptStream.Close();
            msEncrypt.Close();

            //BASE64でエンコードして、文字列に変換する
            return Convert.ToBase64String(resultStr);
        }

		/// <summary>
		/// 文字列を指定したキー文字列で復号化を行う
		/// </summary>
		/// <param name="str">復号化する文字列</param>
		/// <param name="key">キー文字列</param>
		/// <returns>復号化された文字列</returns>
		public static string DecryptString(string str, string key)
		{
			//DES暗号サービスプロバイダを作成する
			DESCryptoServiceProvider des = new DESCryptoServiceProvider();
			//共有キーを作成する
			byte[] pwdBytes = System.Text.Encoding.UTF8.GetBytes(key);

			//DES.Keyが64bit、DES.IVが64bitであることに注意
			des.Key = FdEncript.ResizeBytesArray(pwdBytes, des.Key.Length);
			des.IV = FdEncript.ResizeBytesArray(pwdBytes, des.IV.Length);

			// Reverses the Base64 step of EncryptString; text that is not valid Base64 throws
			// FormatException before any decryption.
			byte[] encryptedStr = Convert.FromBase64String(str);

			//復号化したデータを格納するためのストリーム
			MemoryStream msDecrypt = new MemoryStream(encryptedStr);

			//DESCryptServiceProviderの復号化オブジェクトの作成
			ICryptoTransform desdecrypt = des.CreateDecryptor();

			//CryptoStreamの作成
			CryptoStream cryptStreamDecr = new CryptoStream(
				msDecrypt, desdecrypt, CryptoStreamMode.Read);

			//暗号化されたデータを読み取るためのStreamReaderを作成
			StreamReader srDecrypt = new StreamReader(cryptStreamDecr, System.Text.Encoding.UTF8);

			//暗号化されたデータを復号化して読み取る
			string resultStr = srDecrypt.ReadToEnd();

			//閉じる
			srDecrypt.Close();
			cryptStreamDecr.Close();
			msDecrypt.Close();

			return resultStr;
		}

		/// <summary>
		/// 共有キーとして使うことができるように、byte配列のサイズ変更する
		/// </summary>
		/// <param name="bytes">もとのbyte配列</param>
		/// <param name="newSize">新しいサイズ</param>
		/// <returns>サイズ変更されたbyte配列</returns>
		private static byte[] ResizeBytesArray(byte[] bytes, int newSize)
		{
			// Zero-filled buffer of the target size; a short key leaves the trailing bytes zero,
			// e.g. a 5-byte key gives 8 bytes ending in three zeros.
			byte[] newBytes = new byte[newSize];
			if (bytes.Length <= newSize)
			{
				for (int i = 0; i < bytes.Length; i++)
				{
					newBytes[i] = bytes[i];
				}
			}
			else
			{
				//New sizeのサイズが小さすぎるときは、
				//Padding-Modeがあるので以下のようにする
				int pos = 0;
				// A key longer than newSize is folded in by XOR with wraparound, so every key byte
				// affects the result: for 10 bytes into 8, bytes 8 and 9 are XORed into positions
				// 0 and 1.
				for (int i = 0; i < bytes.Length; i++)
				{
					newBytes[pos++] ^= bytes[i];
					if (pos >= newBytes.Length)
					{
						pos = 0;
					}
				}
			}
			return newBytes;
		}

		/// <summary>
		/// ファイルを暗号化して保存する
		/// </summary>
		/// <param name="inFileName">暗号化されていないファイル名</param>
		/// <param name="outFileName">暗号化されたファイル名</param>
		public static void EncryptFile(string inFileName, string outFileName)
		{
			FdEncript.EncryptFile(inFileName, outFileName, fixedKey);
		}

		/// <summary>
		/// ファイルを復号化して保存する
		/// </summary>
		/// <param name="inFileName">暗号化されているファイル名</param>
		/// <param name="outFileName">復号化されたファイル名</param>
		public static void DecryptFile(string inFileName, string outFileName)
		{
			FdEncript.DecryptFile(inFileName, outFileName, fixedKey);
		}

		/// <summary>
		/// ファイルを指定したキー文字列で暗号化して保存する
		/// </summary>
		/// <param name="inFileName">暗号化されていないファイル名</param>
		/// <param name="outFileName">暗号化されたファイル名</param>
		/// <param name="key">キー文字列</param>
		public static void EncryptFile(string inFileName, string outFileName, string key)
		{
			//暗号化するファイルを開く
			FileStream fsIn = new FileStream(
				inFileName, FileMode.Open, FileAccess.Read);
			//ファイルの内容をすべて読み込む
			byte[] bufferIn = new byte[fsIn.Length];
			// The whole input file is loaded into memory before encryption.
			fsIn.Read(bufferIn, 0, bufferIn.Length);
			fsIn.Close();

			//DES
			DESCryptoServiceProvider des = new DESCryptoServiceProvider();

			//キー
			byte[] pwdBytes = System.Text.Encoding.UTF8.GetBytes(key);
			des.Key = FdEncript.ResizeBytesArray(pwdBytes, des.Key.Length);
			des.IV = FdEncript.ResizeBytesArray(pwdBytes, des.IV.Length);

			//暗号化されたデータを書き込むファイルを開く
			FileStream fsEncrypt = new FileStream(
				outFileName, FileMode.Create, FileAccess.Write);
			ICryptoTransform desdecrypt = des.CreateEncryptor();

			//書き込み用のCryptStreamを作成
			CryptoStream cryptStream = new CryptoStream(
				fsEncrypt, desdecrypt, CryptoStreamMode.Write);
			//書き込む
			cryptStream.Write(bufferIn, 0, bufferIn.Length);
			//閉じる
			cryptStream.Close();
			// cryptStream.Close above has already written the padded final block and must stay
			// ahead of this line so that block reaches the file.
			fsEncrypt.Close();
		}

		/// <summary>
		/// ファイルを指定したキー文字列で復号化して保存する
		/// </summary>
		/// <param name="inFileName">暗号化されているファイル名</param>
		/// <param name="outFileName">復号化されたファイル名</param>
		/// <param name="key">キー文字列</param>
		public static void DecryptFile(string inFileName, string outFileName, string key)
		{
			//DES
			DESCryptoServiceProvider des = new DESCryptoServiceProvider();

			//キー
			byte[] pwdBytes = System.Text.Encoding.UTF8.GetBytes(key);
			des.Key = FdEncript.ResizeBytesArray(pwdBytes, des.Key.Length);
			des.IV = FdEncript.ResizeBytesArray(pwdBytes, des.IV.Length);

			//暗号化されたデータを開く
			FileStream fsIn = new FileStream(
				inFileName, FileMode.Open, FileAccess.Read);
			ICryptoTransform desdecrypt = des.CreateDecryptor();

			//読み取り用のCryptStreamを作成
			CryptoStream cryptStreamDecr = new CryptoStream(
				fsIn, desdecrypt, CryptoStreamMode.Read);

			//復号化したデータを書き出すファイルを開く
			FileStream fsOut = new FileStream(
				outFileName, FileMode.Create, FileAccess.Write);

			//書き出し
			byte[] buf = new byte[256];
			int rLen = 0;
			// Decrypted bytes are copied in 256-byte chunks until Read returns 0, so the decrypted
			// data is never held in memory all at once.
			while ((rLen = cryptStreamDecr.Read(buf, 0, buf.Length)) > 0)
			{
				fsOut.Write(buf, 0, rLen);
			}

			//閉じる
			cryptStreamDecr.Close();
			fsIn.Close();
			fsOut.Close();
		}

        /// <summary>
        /// Sets bit 0x40 and clears bit 0x04 in each byte, e.g. 0x05 becomes 0x45 and then 0x41. It
        /// writes the result back into bt as well as into the returned copy. Because repeating both
        /// operations changes nothing further, calling it on _Key again yields the same key.
        /// </summary>
        private static byte[] bitConvert( byte[] bt )
        {
            byte[] wkbt = new byte[bt.Length];

            for (int i = 0; i < bt.Length; i++)
            {
                bt[i] = (byte)(bt[i] | 0x40);
                bt[i] = (byte)(bt[i] & 0xfb);
                wkbt[i] = bt[i];
            }
            return wkbt;
        }
	}
}

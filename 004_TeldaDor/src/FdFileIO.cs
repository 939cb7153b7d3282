/*
 * Reads and writes primitive values and strings to a FileStream or a byte array in one binary
 * layout. Int32, Int64 and Boolean use BitConverter's byte order and take 4, 8 and 1 bytes.
 * Strings are a 4-byte length followed by that many UTF-8 bytes. The byte-array methods take the
 * position by ref and advance it past the bytes handled, so consecutive calls walk through the
 * fields in sequence, and every Set method returns the number of bytes written. GetStringLength
 * gives the space a string write will need, and readers must call the Get methods in the same
 * order the fields were written.
 */
using System;
using System.IO;
using System.Text;

namespace TeldaDor
{
/// <summary>
/// FdFileIO の概要の説明です。
/// </summary>
public class FdFileIO
{            
/// <summary>
/// FdFileIOクラスのstaticメソッド コンストラクタ
/// （クラスにおいてパブリックなコンストラクタを提供しないことによって、アプリケ ーションによるクラスのインスタンス化を禁止する。）
/// </summary>
    private FdFileIO()
    {
    }    

    /// <summary>
    /// バイト配列をUTF8エンコードをかけて、文字列に変換する。
    /// </summary>
    /// <param name="byteArray"></param>
    /// <returns></returns>
    public static String UTF8BytesArrayToString(byte[] byteArray)
    {
        // Null input gives null; an empty array gives an empty string.
        String convertedString = null;

        if (byteArray!=null)
        {
            Decoder utf8Decoder = Encoding.UTF8.GetDecoder();
            int charCount = utf8Decoder.GetCharCount(byteArray,0,byteArray.Length);
            char[] charArray = new char[charCount];
            utf8Decoder.GetChars(byteArray,0,byteArray.Length,charArray,0);
            convertedString = new String(charArray);
        }

        return convertedString;            
    }

    /// <summary>
    /// UTF8エンコードをかけて、文字列をバイト配列に変換する。
    /// </summary>
    /// <param name="unicodeString"></param>
    /// <returns></returns>
    public static byte[] StringToUTF8BytesArray(String unicodeString)
    {
        byte[] byteArray = null;

        if(unicodeString!=null)
        {        
            // Returns only the encoded characters, with no byte order mark: "abc" gives 3 bytes
            // and "é" gives 2.
            byteArray = new UTF8Encoding().GetBytes(unicodeString);
        }
        
        return byteArray;            
    }

    /// <summary>
    /// ファイルストリームよりInt32を読み取る
    /// </summary>
    /// <param name="fs"></param>
    /// <returns></returns>
    public static int GetInt32FromFile(FileStream fs)
    {
        byte[] byteNum = new byte[4];
        int  num = 0;            

        // On a short read, e.g. fewer than 4 bytes left, the result is 0, the same as a stored 0.
        // The stream position still moves past the bytes that were read.
        if(fs.Read(byteNum , 0 , byteNum.Length) == byteNum.Length)
        {
            num = BitConverter.ToInt32(byteNum , 0);
        }

        return num;
    }

    /// <summary>
    /// ファイルストリームより真偽値を読み取る
    /// </summary>
    /// <param name="fs"></param>
    /// <returns></returns>
    static public bool GetBooleanFromFile(FileStream fs)
    {
        byte[] byteBool = new byte[1];
        bool boolean = false;

        // Any nonzero byte reads as true. End of stream gives false.
        if(fs.Read(byteBool , 0 , byteBool.Length) == byteBool.Length)
        {
            boolean = BitConverter.ToBoolean(byteBool , 0);
        }

        return boolean;

    }

    /// <summary>
    /// バイト配列よりInt32を読み取る
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <returns></returns>
    public static int GetInt32FromByte(ref int offset , byte[] bt)
    {
        byte[] byteInt32 = new byte[4];

        // Throws when fewer than 4 bytes remain after offset. In that case offset is left
        // unchanged.
        int int32 = BitConverter.ToInt32(bt, offset);       
        // byteInt32 supplies only its length of 4, so an offset of 10 becomes 14.
        offset = offset + byteInt32.Length;
        return int32;
    }

    /// <summary>
    /// バイト配列より真偽値を読み取る
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <returns></returns>
    public static bool GetBooleanFromByte(ref int offset , byte[] bt)
    {
        byte[] byteBoolean = new byte[1];
                
        bool boolean = BitConverter.ToBoolean(bt, offset);            
        offset = offset + byteBoolean.Length;

        return boolean;
    }

    /// <summary>
    /// バイト配列より文字列を読み取る。
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <returns></returns>
    public static string GetStringFromByte(ref int offset , byte[] bt)
    {
        // Mirrors SetStringToByte. On a little-endian machine, offset 0 over bytes 03 00 00 00 61
        // 62 63 returns "abc" and leaves offset at 7. A stored length of 0, which is written for
        // both null and empty strings, returns an empty string.
        int stringLength = GetInt32FromByte(ref offset , bt);

        byte[] byteString = new byte[stringLength];

        //文字列取得
        string str=null;
            
        // Throws IndexOutOfRangeException when bt holds fewer bytes than the stored length. A
        // negative length already throws when the array is allocated.
        for(int i = 0 ; i < byteString.Length ; i++)
        {
            byteString[i] = bt[offset + i];
        }
        offset = offset + byteString.Length;
        
        str = UTF8BytesArrayToString(byteString);

        return str;            
    }

    /// <summary>
    ///  ファイルに真偽値を書き込む (SET文)
    /// </summary>
    /// <param name="fs"></param>
    /// <param name="boolean"></param>
    /// <returns></returns>
    static public int SetBooleanToFile(FileStream fs , bool boolean)
    {
        // A bool is one byte: 1 for true, 0 for false.
        byte[] bBool = BitConverter.GetBytes(boolean);    
        fs.Write(bBool , 0 , bBool.Length);
        
        return bBool.Length;
    }

    /// <summary>
    /// ファイルに32bit整数を書き込む (SET文)
    /// </summary>
    /// <param name="fs"></param>
    /// <param name="int32"></param>
    /// <returns></returns>
    public static int SetInt32ToFile(FileStream fs , int int32)
    {
        byte[] bInt32 = BitConverter.GetBytes(int32);
        fs.Write(bInt32 , 0 , bInt32.Length);

        return bInt32.Length;
    }

    /// <summary>
    /// ファイルに64bit整数を書き込む
    /// </summary>
    /// <param name="fs"></param>
    /// <param name="int64"></param>
    /// <returns></returns>
    public static int SetLongToFile(FileStream fs , long int64)
    {
        byte[] bLong = BitConverter.GetBytes(int64);
        fs.Write(bLong, 0, bLong.Length);

        return bLong.Length;
    }

    /// <summary>
    /// ファイルストリームより文字列を読み取る。
    /// </summary>
    /// <param name="fs"></param>
    /// <returns></returns>
    public static string GetStringFromFile(FileStream fs)
    {
        // Mirrors SetStringToFile. A cut-short payload returns null, while a zero length,
        // including one from a failed length read, returns an empty string.
        int stringLength = GetInt32FromFile(fs);            

        byte[] byteString = new byte[stringLength];

        String str=null;

        if(fs.Read(byteString , 0 , byteString.Length) == byteString.Length)
        {
            str = UTF8BytesArrayToString(byteString);            
        }

        return str;

    }
    
    /// <summary>
    /// ファイルストリームに、文字列を書き込む。
    /// </summary>
    /// <param name="fs"></param>
    /// <param name="unicodeString"></param>
    /// <returns></returns>
    public static int SetStringToFile(FileStream fs , string unicodeString)
    {
        // A null string is written as only a zero length, the same bytes as an empty string, so it
        // reads back as empty.
        if(unicodeString == null){
            SetInt32ToFile(fs , 0);
            return 4;
        }        

        byte[] byteString = StringToUTF8BytesArray(unicodeString);            

        int byteLength = SetInt32ToFile(fs , byteString.Length);

        fs.Write(byteString , 0 , byteString.Length);

        // Total bytes written: "abc" returns 3 + 4 = 7, the same as GetStringLength reports.
        return byteString.Length + byteLength;

    }

    /// <summary>
    /// 文字列変数を格納しているバイト配列の「長さ」を返す
    /// </summary>
    /// <param name="unicodeString"></param>
    /// <returns></returns>
    public static int GetStringByteArrayLength(string unicodeString)
    {
        // Payload size only, without the 4-byte prefix. Null counts as 0.
        if(unicodeString == null){
            return 0;
        }        

        byte[] byteString = StringToUTF8BytesArray(unicodeString);          

        return byteString.Length;
    }

    /// <summary>
    /// 文字列変数のファイル書き込みに必要なバイト数を取得する
    /// </summary>
    /// <param name="unicodeString"></param>
    /// <returns></returns>
    public static int GetStringLength(string unicodeString)
    {
        // Size including the prefix: null needs 4 bytes, and "é" needs 2 + 4 = 6.
        if(unicodeString == null){
            return 4 ;
        }        

        byte[] byteString = StringToUTF8BytesArray(unicodeString);            

        return byteString.Length + 4;
    }
    
    /// <summary>
    /// バイト配列に真偽値を書き込む（SET文）
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <param name="boolean"></param>
    /// <returns></returns>
    public static int SetBooleanToByte(ref int offset , ref byte[] bt , bool boolean)
    {
        // The caller must leave room at offset in bt. Otherwise the write throws
        // IndexOutOfRangeException.
        byte[] bBool = BitConverter.GetBytes(boolean);
        
        foreach(byte b in bBool) 
        {
            bt[offset]=b;
            offset++;
        }

        return bBool.Length;
    }

    /// <summary>
    /// バイト配列に整数を書き込む（SET文）
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <param name="int32"></param>
    /// <returns></returns>
    public static int SetInt32ToByte(ref int offset , ref byte[] bt , int int32)
    {
        byte[] bInt32 = BitConverter.GetBytes(int32);        
        
        // Bytes are copied one at a time. If bt is too short, the bytes that fit are already
        // stored and offset is already advanced when the exception is thrown.
        foreach(byte b in bInt32) 
        {
            bt[offset]=b;
            offset++;
        }

        return bInt32.Length;
    }    

    /// <summary>
    /// バイト配列にLong値を書き込む
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <param name="int64"></param>
    /// <returns></returns>
    public static int SetLongToByte(ref int offset , ref byte[] bt , long int64)
    {
        byte[] bLong = BitConverter.GetBytes(int64);        
        
        foreach(byte b in bLong) 
        {
            bt[offset]=b;
            offset++;
        }

        return bLong.Length;

    }
    
    /// <summary>
    /// バイト配列に文字列を書き込む（SET文）
    /// </summary>
    /// <param name="offset"></param>
    /// <param name="bt"></param>
    /// <param name="unicodeString"></param>
    /// <returns></returns>
    public static int SetStringToByte(ref int offset , ref byte[] bt , string unicodeString)
    {
        // Null writes only a zero length and returns 4, the same result as an empty string.
        if(unicodeString == null){
            SetInt32ToByte(ref offset , ref bt , 0);
            return 4;
        }        

        byte[] byteString = StringToUTF8BytesArray(unicodeString);

        int byteLength = SetInt32ToByte(ref offset , ref bt , byteString.Length);                    

        foreach(byte b in byteString) 
        {
            bt[offset]=b;
            offset++;
        }
        
        // Prefix plus payload, equal to what GetStringLength returns for the same string.
        return byteString.Length + byteLength;
    }

}
}

/*
 * Holds one saved search range and converts it to and from the saved byte data through FdFileIO.
 * GetBinDataSearchSetting and SetBinDataSearchSetting both pass a shared offset by ref, so each
 * field advances it for the next one. The two methods and GetBinDataSearchSettingLength must keep
 * the same field order: address, mask, community name, user name, context name, then the 32-bit
 * port. A change to one of the three must be made to all of them, or later records in the same
 * buffer are read from the wrong position.
 */
namespace TeldaDor
{
    ///<summary>
    /// Structure of the saved data: one search range (FdDevSrchInfo)
    ///<summary>
    public class FdBinDataSrchSetting
    {
        private string ipAddress;
        private string subnetMask;
        private string snmpv1ComName;
        private string snmpv3UserName;
        private string snmpv3ContextName;
        private int snmpPortNum;

        public FdBinDataSrchSetting(){
        }

        public string IpAddress{ get{ return ipAddress; } set{ ipAddress = value; } }
        public string SubnetMask{ get{ return subnetMask; } set{ subnetMask = value; } }
        public string Snmpv1ComName{ get{ return snmpv1ComName; } set{ snmpv1ComName = value; } }
        public string Snmpv3UserName{ get{ return snmpv3UserName; } set{ snmpv3UserName = value; } }
        public string Snmpv3ContextName{ get{ return snmpv3ContextName; } set{ snmpv3ContextName = value; } }
        public int SnmpPortNum{ get{ return snmpPortNum; } set{ snmpPortNum = value; } }

        /// <summary>
        /// Reads from offset in bt and leaves offset just past the port number. The caller can then
        /// read the next record at the returned offset.
        /// </summary>
        public void GetBinDataSearchSetting(ref int offset, byte[] bt){
            this.ipAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.subnetMask = FdFileIO.GetStringFromByte(ref offset, bt);
            this.snmpv1ComName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.snmpv3UserName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.snmpv3ContextName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.snmpPortNum = FdFileIO.GetInt32FromByte(ref offset, bt);
        }

        public int GetBinDataSearchSettingLength(){
            // The size is each string's size from FdFileIO.GetStringLength, plus 4 for the Int32
            // port. For example, adding a field means adding its size here too.
            return FdFileIO.GetStringLength(this.ipAddress) + FdFileIO.GetStringLength(this.subnetMask)
                + FdFileIO.GetStringLength(this.snmpv1ComName) + FdFileIO.GetStringLength(this.snmpv3UserName)
                + FdFileIO.GetStringLength(this.snmpv3ContextName) + 4;
        }

        /// <summary>
        /// Writes to bt at offset in the same order that GetBinDataSearchSetting reads. bt is
        /// passed by ref, so FdFileIO may replace the array.
        /// </summary>
        public void SetBinDataSearchSetting(ref int offset, ref byte[] bt){
            FdFileIO.SetStringToByte(ref offset, ref bt, this.ipAddress);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.subnetMask);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.snmpv1ComName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.snmpv3UserName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.snmpv3ContextName);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.snmpPortNum);
        }
    }
}

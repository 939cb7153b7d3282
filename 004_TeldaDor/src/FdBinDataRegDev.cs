/*
 * Holds one registered device as stored in the saved blob and converts it to and from bytes at a
 * running offset. FdBinData adds up GetBinDataRegDevLength over all devices to size its buffer and
 * place the search-setting section. It then calls SetBinDataRegDev for each device in turn. On
 * load it calls GetBinDataRegDev in the same order, and each call moves the shared offset past its
 * record.
 */
namespace TeldaDor
{
    ///<summary>
    /// Structure of the saved data: one registered device
    ///<summary>
    public class FdBinDataRegDev
    {
        private string regDevName;
        private string ipAddress;
        private string dnsName;
        private string modelName;
        private string sysName;
        private string macAddress;
        private string devPassword;
        private bool saveDevPwd;
        private string openApiUserName;
        private string openApiPassword;
        private int openApiPortNum;
        private bool saveOpenApiPwd;

        public FdBinDataRegDev(){
        }

        public string RegDevName{ get{ return regDevName; } set{ regDevName = value; } }
        public string IpAddress{ get{ return ipAddress; } set{ ipAddress = value; } }
        public string DnsName{ get{ return dnsName; } set{ dnsName = value; } }
        public string ModelName{ get{ return modelName; } set{ modelName = value; } }
        public string SysName{ get{ return sysName; } set{ sysName = value; } }
        public string MacAddress{ get{ return macAddress; } set{ macAddress = value; } }
        public string DevPassword{ get{ return devPassword; } set{ devPassword = value; } }
        public bool SaveDevPwd{ get{ return saveDevPwd; } set{ saveDevPwd = value; } }
        public string OpenApiUserName{ get{ return openApiUserName; } set{ openApiUserName = value; } }
        public string OpenApiPassword{ get{ return openApiPassword; } set{ openApiPassword = value; } }
        public int OpenApiPortNum{ get{ return openApiPortNum; } set{ openApiPortNum = value; } }
        public bool SaveOpenApiPwd{ get{ return saveOpenApiPwd; } set{ saveOpenApiPwd = value; } }

        /// <summary>
        /// Field order must match SetBinDataRegDev and GetBinDataRegDevLength.
        /// </summary>
        public void GetBinDataRegDev(ref int offset, byte[] bt){
            // Fields are read back in exactly the order SetBinDataRegDev writes them; swapping two
            // lines would shift every later field and every later device.
            this.regDevName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.ipAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.dnsName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.modelName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.sysName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.macAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.devPassword = FdFileIO.GetStringFromByte(ref offset, bt);
            this.saveDevPwd = FdFileIO.GetBooleanFromByte(ref offset, bt);
            this.openApiUserName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.openApiPassword = FdFileIO.GetStringFromByte(ref offset, bt);
            // The port sits between the OpenAPI password and the last flag, matching the 4 counted
            // for it in the length.
            this.openApiPortNum = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.saveOpenApiPwd = FdFileIO.GetBooleanFromByte(ref offset, bt);
        }

        public int GetBinDataRegDevLength(){
            // Nine strings plus 1, 4 and 1 for the two flags and the port: a device whose nine
            // strings each measure 20 by GetStringLength totals 9 × 20 + 6 = 186. If this
            // disagrees with what SetBinDataRegDev writes, FdBinData's buffer size and section
            // offsets no longer match the data.
            return FdFileIO.GetStringLength(this.regDevName) + FdFileIO.GetStringLength(this.ipAddress)
                + FdFileIO.GetStringLength(this.dnsName) + FdFileIO.GetStringLength(this.modelName)
                + FdFileIO.GetStringLength(this.sysName) + FdFileIO.GetStringLength(this.macAddress)
                + FdFileIO.GetStringLength(this.devPassword) + 1
                + FdFileIO.GetStringLength(this.openApiUserName) + FdFileIO.GetStringLength(this.openApiPassword) + 4 + 1;
        }

        /// <summary>
        /// A field added here must also be added to GetBinDataRegDev and GetBinDataRegDevLength, at
        /// the same position.
        /// </summary>
        public void SetBinDataRegDev(ref int offset, ref byte[] bt){
            FdFileIO.SetStringToByte(ref offset, ref bt, this.regDevName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.ipAddress);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.dnsName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.modelName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.sysName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.macAddress);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.devPassword);
            // The device password flag comes right after the device password, before the OpenAPI
            // fields.
            FdFileIO.SetBooleanToByte(ref offset, ref bt, this.saveDevPwd);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.openApiUserName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.openApiPassword);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.openApiPortNum);
            FdFileIO.SetBooleanToByte(ref offset, ref bt, this.saveOpenApiPwd);
        }
    }
}

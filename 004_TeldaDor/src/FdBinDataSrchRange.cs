/*
 * Holds a start and an end IP address string for a search range and moves them through FdFileIO,
 * to and from a FileStream or a byte array with a running offset. Unlike the PCL form record, it
 * writes no length field ahead of the two strings.
 */
namespace TeldaDor {

    ///<summary>
    /// 2007/01/16 Download Font File
    /// Structure of data file
    /// BinDataSrchRange
    ///<summary>
    public class FdBinDataSrchRange
    {
        private string sIpAddress;
        private string eIpAddress;

        public FdBinDataSrchRange() : this(null, null){
        }

        public FdBinDataSrchRange(string sIpAddress, string eIpAddress){
            this.sIpAddress = sIpAddress;
            this.eIpAddress = eIpAddress;
        }

        //Property
        public string SIpAddress{
            get{
                return this.sIpAddress;
            }
            set{
                this.sIpAddress = value;
            }
        }
        public string EIpAddress{
            get{
                return this.eIpAddress;
            }
            set{
                this.eIpAddress = value;
            }
        }

        /// <summary>
        /// Reads the start address and then the end address, the same order the write methods use.
        /// </summary>
        public void GetBinDataSearchRange(System.IO.FileStream fs){
            this.sIpAddress = FdFileIO.GetStringFromFile(fs);
            this.eIpAddress = FdFileIO.GetStringFromFile(fs);
        }
        public void GetBinDataSearchRange(ref int offset, byte[] bt){
            this.sIpAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.eIpAddress = FdFileIO.GetStringFromByte(ref offset, bt);
        }

        /// <summary>
        /// Returns the sum of what FdFileIO reports for each of the two string writes.
        /// </summary>
        public int SetBinDataSearchRange(System.IO.FileStream fs){
            int length = 0;
            length += FdFileIO.SetStringToFile(fs, this.sIpAddress);
            length += FdFileIO.SetStringToFile(fs, this.eIpAddress);

            return length;
        }
        /// <summary>
        /// Sizes the record without writing anything by adding FdFileIO.GetStringLength for both
        /// strings.
        /// </summary>
        public int GetBinDataSearchRangeLength()
        {
            int length = 0;

            length += FdFileIO.GetStringLength(this.sIpAddress);
            length += FdFileIO.GetStringLength(this.eIpAddress);

            return length;
        }

        /// <summary>
        /// Offset advances across both strings, so after return it points past the end address.
        /// </summary>
        public int SetBinDataSearchRange(ref int offset, ref byte[] bt){
            int length = 0;
            length += FdFileIO.SetStringToByte(ref offset, ref bt, this.sIpAddress);
            length += FdFileIO.SetStringToByte(ref offset, ref bt, this.eIpAddress);
            return length;
        }




    }
}

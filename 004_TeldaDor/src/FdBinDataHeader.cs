namespace TeldaDor
{
    ///<summary>
    /// Structure of the saved data: the header at the start of the blob gives where the
    /// registered devices, the search settings and the PCL forms (then FdBinDataDefault) begin.
    ///<summary>
    public class FdBinDataHeader
    {
        public const int HeaderLength = 12;

        private int regDevOffset = HeaderLength;
        private int searchOffset = HeaderLength;
        private int pclFormOffset = HeaderLength;

        public int RegDevOffset{
            get{ return this.regDevOffset; }
            set{ this.regDevOffset = value; }
        }
        public int SearchOffset{
            get{ return this.searchOffset; }
            set{ this.searchOffset = value; }
        }
        public int PclFormOffset{
            get{ return this.pclFormOffset; }
            set{ this.pclFormOffset = value; }
        }

        public void GetBinDataHeader(byte[] bt){
            int offset = 0;
            this.regDevOffset = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.searchOffset = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.pclFormOffset = FdFileIO.GetInt32FromByte(ref offset, bt);
        }

        public void SetBinDataHeader(ref int offset, ref byte[] bt){
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.regDevOffset);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.searchOffset);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.pclFormOffset);
        }
    }
}

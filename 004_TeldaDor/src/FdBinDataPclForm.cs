/*
 * Holds one record of the PCL form data file: a device's model name, IP address, MAC address,
 * destination, form ID and file name, plus a leading length value. Reads and writes go through
 * FdFileIO, either on a FileStream or on a byte array with a running offset. Both directions use
 * one fixed field order: length, three strings, two integers, then the file name. Before writing,
 * each write method recomputes the length so that the stored value matches the fields that follow
 * it.
 */
namespace TeldaDor
{

    ///<summary>
    /// 2007/01/16 Download Font File
    /// Structure of data file
    /// BinDataPclForm.dat
    ///<summary>
    public class FdBinDataPclForm
    {
        /// <summary>
        /// Holds the value last read from a file or buffer, or last computed by
        /// ResetBinDataPclFormLength or BinDataPclFormLength; the property setters of the other
        /// fields never update it.
        /// </summary>
        private int length;
        private string modelName;
        private string ipAddress;
        private string macAddress;
        private int destination;
        private int formID;
        private string fileName;

        /// <summary>
        /// Chains to the full constructor with nulls and zeros, so length stays 0 until it is read
        /// or recomputed.
        /// </summary>
        public FdBinDataPclForm() : this(null, null, null, 0, 0, null){
        }
        public FdBinDataPclForm(string modelName, string ipAddress, string macAddress, int destination, int formID, string fileName){
            this.modelName = modelName;
            this.ipAddress = ipAddress;
            this.macAddress = macAddress;
            this.destination = destination;
            this.formID = formID;
            this.fileName = fileName;
        }

        //Property
        public int Length{
            get{
                return this.length;
            }
            set{
                this.length = value;
            }
        }

        public string ModelName{
            get{
                return this.modelName;
            }
            set{
                this.modelName = value;
            }
        }
        public string IpAddress{
            get{
                return this.ipAddress;
            }
            set{
                this.ipAddress = value;
            }
        }
        public string MacAddress{
            get{
                return this.macAddress;
            }
            set{
                this.macAddress = value;
            }
        }
        public int Destination{
            get{
                return this.destination;
            }
            set{
                this.destination = value;
            }
        }
        public int FormID{
            get{
                return this.formID;
            }
            set{
                this.formID = value;
            }
        }
        public string FileName{
            get{
                return this.fileName;
            }
            set{
                this.fileName = value;
            }
        }
        
        /// <summary>
        /// Must read the fields in the same order that SetBinDataPclForm writes them; the stored
        /// length is loaded into the field but is not checked against the bytes that follow it.
        /// </summary>
        public void GetBinDataPclForm(System.IO.FileStream fs){
            this.length = FdFileIO.GetInt32FromFile(fs);
            this.modelName = FdFileIO.GetStringFromFile(fs);
            this.ipAddress = FdFileIO.GetStringFromFile(fs);
            this.macAddress = FdFileIO.GetStringFromFile(fs);
            this.destination = FdFileIO.GetInt32FromFile(fs);
            this.formID = FdFileIO.GetInt32FromFile(fs);
            this.fileName = FdFileIO.GetStringFromFile(fs);
        }

        /// <summary>
        /// Each FdFileIO call advances offset past the value it read, so on return offset points
        /// just after this record and the caller can read the next record from the same buffer.
        /// </summary>
        public void GetBinDataPclForm(ref int offset, byte[] bt){
            this.length = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.modelName = FdFileIO.GetStringFromByte(ref offset, bt);
            this.ipAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.macAddress = FdFileIO.GetStringFromByte(ref offset, bt);
            this.destination = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.formID = FdFileIO.GetInt32FromByte(ref offset, bt);
            this.fileName = FdFileIO.GetStringFromByte(ref offset, bt);
        }

        /// <summary>
        /// Counts 4 bytes for the length itself, 4 for each integer, and 4 plus the string's
        /// byte-array length for each string; if the helper reports 6, 11, 17 and 8 bytes for the
        /// four strings, the total is 4+10+15+21+4+4+12 = 70.
        /// </summary>
        public void ResetBinDataPclFormLength(){
            this.length = 4;
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.modelName);
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.ipAddress);
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.macAddress);
            this.length += 4;
            this.length += 4;
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.fileName);
        }
        /// <summary>
        /// Performs the same computation as ResetBinDataPclFormLength, so it also overwrites the
        /// stored length field as a side effect, and then returns the result.
        /// </summary>
        public int BinDataPclFormLength()
        {
            this.length = 4;
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.modelName);
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.ipAddress);
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.macAddress);
            this.length += 4;
            this.length += 4;
            this.length += 4 + FdFileIO.GetStringByteArrayLength(this.fileName);

            return this.length;
        }

        public void SetBinDataPclForm(System.IO.FileStream fs){
            // Recomputing first keeps the written length consistent with the fields that follow;
            // without this step, a length that was read earlier or left at 0 would be written
            // instead.
            this.ResetBinDataPclFormLength();
            FdFileIO.SetInt32ToFile(fs, this.length);
            FdFileIO.SetStringToFile(fs, this.modelName);
            FdFileIO.SetStringToFile(fs, this.ipAddress);
            FdFileIO.SetStringToFile(fs, this.macAddress);
            FdFileIO.SetInt32ToFile(fs, this.destination);
            FdFileIO.SetInt32ToFile(fs, this.formID);
            FdFileIO.SetStringToFile(fs, this.fileName);
        }
        /// <summary>
        /// Writes the same sequence into the buffer; offset and array go by reference through every
        /// helper, and offset ends just past the record.
        /// </summary>
        public void SetBinDataPclForm(ref int offset, ref byte[] bt){
            this.ResetBinDataPclFormLength();
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.length);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.modelName);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.ipAddress);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.macAddress);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.destination);
            FdFileIO.SetInt32ToByte(ref offset, ref bt, this.formID);
            FdFileIO.SetStringToByte(ref offset, ref bt, this.fileName);
        }
    }
}

/*
 * Event argument that carries an FdErrorDetailsJobToDevice detail object and a flag telling
 * handlers whether an error exists; both values are plain settable properties.
 */
namespace TeldaDor
{
    using System;

    public class ErrorJobToDeviceEventArgs : EventArgs 
    {

        private FdErrorDetailsJobToDevice m_detail;

        public FdErrorDetailsJobToDevice Detail
        {
            get { return this.m_detail; }
            set { this.m_detail = value; }
        }

        private bool isError;

        public bool IsExistError
        {
            get { return this.isError; }
            set { this.isError = value; }
        }

        public ErrorJobToDeviceEventArgs() {}

    }
}

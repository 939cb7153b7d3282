using System.Drawing;

namespace TeldaDor
{
	/// <summary>
	/// Management Class for Device Job Error Details
	/// </summary>
	public class FdErrorDetailsJobToDevice
	{
		private string m_Address;
		private string m_DevName;
		private string m_FileName;
		
		/// <summary>
		/// Constructor
		/// </summary>
		public FdErrorDetailsJobToDevice()
		{
			m_Address = "";
			m_DevName = "";
			m_FileName = "";
		}

		/// <summary>
		/// Device IP Address
		/// </summary>
		public string DeviceAddress 
		{
			get
			{
				return m_Address;
			}
			set 
			{
				m_Address = value;
			}
		}
		/// <summary>
		/// Device Name to Register
		/// </summary>
		public string DeviceRegistName 
		{
			get
			{
				return m_DevName;
			}
			set 
			{
				m_DevName = value;
			}
		}
		/// <summary>
		/// Font File Name
		/// </summary>
		public string FontFileName
		{
			get
			{
				return m_FileName;
			}
			set 
			{
				m_FileName = value;
			}
		}
	}
}

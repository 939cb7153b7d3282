using System;

namespace TeldaDor
{
	/// <summary>
	/// Device Information to Manage PDL
	/// </summary>
	public class FdDevPdlInfo
	{
		private FdPdlType pdlType;
		private FdCtrlType ctrlType;

		/// <summary>
		/// Constructor
		/// </summary>
		public FdDevPdlInfo() : this(FdPdlType.Unknown, FdCtrlType.Unknown)
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="pdlType">Device PDL Type</param>
		/// <param name="ctrlType">Control System Type of Device</param>
		public FdDevPdlInfo(FdPdlType pdlType, FdCtrlType ctrlType)
		{
			this.pdlType = pdlType;
			this.ctrlType = ctrlType;
		}

		/// <summary>
		/// Get PDL Type
		/// </summary>
		public FdPdlType PdlType
		{
			get 
			{
				return pdlType;
			}
		}

		/// <summary>
		/// Get Control System Type
		/// </summary>
		public FdCtrlType CtrlType
		{
			get
			{
				return ctrlType;
			}
		}
	}
}

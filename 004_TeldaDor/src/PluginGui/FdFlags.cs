namespace TeldaDor.PluginGui
{
	/// <summary>
	/// FdDevInfo.Attribute のビット used by the bulk add screen.
	/// </summary>
	public class FdFlags
	{
		/// <summary>処理中の機器 (bit 2, DevInfoAttribute.FontRetrieving)</summary>
		public const uint Selected = (uint)DevInfoAttribute.FontRetrieving;
	}
}

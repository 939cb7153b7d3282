/*
 * Shows the device's registration name, group, model name and address in four read-only rows. The
 * rows are left empty here; the text boxes are public so code outside the dialog can fill them.
 */
namespace TeldaDor.SSLGUI
{
	/// <summary>
	/// SSL無効時の確認画面: the device is reached without SSL; OK connects.
	/// </summary>
	public class FSSLNone : FSSLBase
	{
		public System.Windows.Forms.TextBox txtRegistName_No;
		public System.Windows.Forms.TextBox txtGroupName_No;
		public System.Windows.Forms.TextBox txtModelName_No;
		public System.Windows.Forms.TextBox txtAddress_No;

		public FSSLNone()
			: base("Connection", "The connection to the device is not encrypted (SSL is off). Click OK to connect.")
		{
			Name = "FSSLNone";
			txtRegistName_No = AddRow("txtRegistName_No", "Registration name:");
			txtGroupName_No = AddRow("txtGroupName_No", "Group:");
			txtModelName_No = AddRow("txtModelName_No", "Model name:");
			txtAddress_No = AddRow("txtAddress_No", "Address:");
			// Called after the last row so the buttons land below it.
			AddButtons();
		}
	}
}

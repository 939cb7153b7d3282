/*
 * Shows six read-only rows: the device's registration name, model name and address, then the
 * certificate's subject, issuer and validity period. The public text boxes are left empty here.
 */
namespace TeldaDor.SSLGUI
{
	/// <summary>
	/// SSL有効時の確認画面: the device and its server certificate; OK connects.
	/// </summary>
	public class FSSLWarning : FSSLBase
	{
		public System.Windows.Forms.TextBox txtRegistName_No;
		public System.Windows.Forms.TextBox txtModelName_No;
		public System.Windows.Forms.TextBox txtAddress_No;
		public System.Windows.Forms.TextBox txtName;
		public System.Windows.Forms.TextBox txtIssuerName;
		public System.Windows.Forms.TextBox txtPeriod;

		public FSSLWarning()
			: base("Security certificate", "The device uses SSL. Check its certificate; click OK to connect.")
		{
			Name = "FSSLWarning";
			txtRegistName_No = AddRow("txtRegistName_No", "Registration name:");
			txtModelName_No = AddRow("txtModelName_No", "Model name:");
			txtAddress_No = AddRow("txtAddress_No", "Address:");
			txtName = AddRow("txtName", "Issued to:");
			txtIssuerName = AddRow("txtIssuerName", "Issued by:");
			txtPeriod = AddRow("txtPeriod", "Valid:");
			// Six rows give a client area of 56 + 6 × 28 + 43 = 267 high.
			AddButtons();
		}
	}
}

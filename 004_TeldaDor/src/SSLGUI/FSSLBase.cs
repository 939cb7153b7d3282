/*
 * Builds the connection confirmation dialogs in code, from the top down. The constructor places
 * the message, and subclasses add read-only rows one below another with AddRow. AddButtons has to
 * come last, because it puts OK and Cancel under the last row and sets the final height.
 */
using System.Drawing;
using System.Windows.Forms;

namespace TeldaDor.SSLGUI
{
	/// <summary>
	/// 接続確認ダイアログの共通部分 (FSSLWarning, FSSLNone): a message, read-only rows of the device
	/// and the certificate, OK and Cancel. OK continues with the connection.
	/// </summary>
	public class FSSLBase : System.Windows.Forms.Form
	{
		/// <summary>
		/// Top of the next row: starts at 56, below the message, and grows by 28 per row.
		/// </summary>
		private int rowTop;

		protected FSSLBase(string title, string message)
		{
			Text = title;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(420, 0);
			Label lbl = new Label();
			lbl.Text = message;
			lbl.SetBounds(12, 12, 396, 40);
			Controls.Add(lbl);
			rowTop = 56;
		}

		/// <summary>項目を一行追加する</summary>
		protected TextBox AddRow(string name, string caption)
		{
			Label lbl = new Label();
			lbl.Text = caption;
			lbl.SetBounds(12, rowTop + 3, 130, 20);
			TextBox txt = new TextBox();
			txt.Name = name;
			txt.ReadOnly = true;
			txt.SetBounds(148, rowTop, 260, 20);
			Controls.Add(lbl);
			Controls.Add(txt);
			rowTop += 28;
			return txt;
		}

		/// <summary>OK / Cancel を最後の行の下に置く</summary>
		protected void AddButtons()
		{
			Button ok = new Button();
			ok.Name = "btnOK";
			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			ok.SetBounds(252, rowTop + 8, 75, 23);
			Button cancel = new Button();
			cancel.Name = "btnCancel";
			cancel.Text = "Cancel";
			cancel.DialogResult = DialogResult.Cancel;
			cancel.SetBounds(333, rowTop + 8, 75, 23);
			Controls.Add(ok);
			Controls.Add(cancel);
			AcceptButton = ok;
			CancelButton = cancel;
			// Example: four rows leave rowTop at 56 + 4 × 28 = 168. The buttons then sit at 176
			// and the client area is 211 high.
			ClientSize = new Size(420, rowTop + 43);
		}
	}
}

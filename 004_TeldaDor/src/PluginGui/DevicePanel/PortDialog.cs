using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using TeldaDor.Common;

namespace TeldaDor.PluginGui.DevicePanel
{
	/// <summary>
	/// デバイス登録画面のタブ: the device's RAW port ("RawPort", read by BaseForm.CreateDeviceInfo;
	/// a device without one uses FdDevInfo's default port).
	/// </summary>
	public class PortDialog : UserControl, IDeviceRegistPanel
	{
		private Label lblRawPort;
		private TextBox txtRawPort;

		public PortDialog()
		{
			lblRawPort = new Label();
			lblRawPort.Name = "lblRawPort";
			lblRawPort.Text = "RAW port number:";
			lblRawPort.SetBounds(12, 15, 130, 20);
			txtRawPort = new TextBox();
			txtRawPort.Name = "txtRawPort";
			txtRawPort.MaxLength = 5;
			txtRawPort.SetBounds(148, 12, 80, 20);
			Controls.Add(lblRawPort);
			Controls.Add(txtRawPort);
			Name = "PortDialog";
			Text = "Font";
			Size = new System.Drawing.Size(360, 60);
		}

		public void SetTargetData(Bean target)
		{
			string port = target.GetValueAsString(FntDLConst.RAWPORT);
			txtRawPort.Text = string.IsNullOrEmpty(port) ? new FdDevInfo().RawPortNumber.ToString() : port;
		}

		/// <summary>
		/// 1..65535 を RawPort に書く; anything else leaves target as it was.
		/// </summary>
		public bool UpdateTargetData(Bean target, bool isClosing)
		{
			int port;
			if (!int.TryParse(txtRawPort.Text, out port) || port < 1 || port > 65535)
			{
				// the message is shown here, as the host's own pages do
				txtRawPort.Focus();
				MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg11"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
					MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}
			target.SetValue(FntDLConst.RAWPORT, port.ToString());
			return true;
		}

		/// <summary>always empty: UpdateTargetData shows its message itself</summary>
		public string GetErrorMessage()
		{
			return "";
		}

		public Control GetErrorControl()
		{
			return txtRawPort;
		}
	}
}

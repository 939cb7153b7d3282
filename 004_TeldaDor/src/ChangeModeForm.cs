/*
 * A modal dialog that lets the user pick one of three modes with radio buttons, with individual
 * delete preselected; the caller reads the public radio buttons after it closes. The OK button
 * closes with DialogResult.OK and first sets a flag that the Closing handler checks. Any other
 * close asks the user to confirm, and a No answer keeps the dialog open. Help opens a help topic,
 * and Load applies the shared form style.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// フォントファイル削除モード選択画面のフォームクラスです。
	/// </summary>
	public class ChangeModeForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox SelectModeGroupBox;
		private System.Windows.Forms.Button SelectModeHelpButton;
		private System.Windows.Forms.Button SelectModeOKButton;
		private System.Windows.Forms.Button SelectModeCancelButton;
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// 個別削除ラジオボタンのプロパティです。
		/// </summary>
		public RadioButton AddDeleteRadioButton;

		/// <summary>
		/// 一括登録ラジオボタンのプロパティです。
		/// </summary>
		public RadioButton AddCollectivelyRadioButton;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;

		/// <summary>
		/// 一括削除ラジオボタンのプロパティです。
		/// </summary>
		public System.Windows.Forms.RadioButton DeleteCollectivelyRadioButton;

		// OKボタン操作済みフラグ
		private bool bOkFlg = false;

		/// <summary>
		/// コンストラクタです。
		/// </summary>
		public ChangeModeForm()
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
			// Radio buttons in the same group box uncheck each other, so checking this one makes
			// it the single default choice when the dialog opens.
			AddDeleteRadioButton.Checked = true;
		}

		/// <summary>
		/// クリーンアップは、使用このメソッドを中止します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// InitializeComponent never assigns components, so it stays null here and the
				// check skips the call.
				if ( components != null ) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。
		/// このメソッドの内容をコード エディタで修正しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChangeModeForm));
			this.label1 = new System.Windows.Forms.Label();
			this.SelectModeGroupBox = new System.Windows.Forms.GroupBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.DeleteCollectivelyRadioButton = new System.Windows.Forms.RadioButton();
			this.AddCollectivelyRadioButton = new System.Windows.Forms.RadioButton();
			this.AddDeleteRadioButton = new System.Windows.Forms.RadioButton();
			this.SelectModeHelpButton = new System.Windows.Forms.Button();
			this.SelectModeOKButton = new System.Windows.Forms.Button();
			this.SelectModeCancelButton = new System.Windows.Forms.Button();
			this.SelectModeGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// SelectModeGroupBox
			// 
			this.SelectModeGroupBox.Controls.Add(this.label4);
			this.SelectModeGroupBox.Controls.Add(this.label3);
			this.SelectModeGroupBox.Controls.Add(this.label2);
			this.SelectModeGroupBox.Controls.Add(this.DeleteCollectivelyRadioButton);
			this.SelectModeGroupBox.Controls.Add(this.AddCollectivelyRadioButton);
			this.SelectModeGroupBox.Controls.Add(this.AddDeleteRadioButton);
			resources.ApplyResources(this.SelectModeGroupBox, "SelectModeGroupBox");
			this.SelectModeGroupBox.Name = "SelectModeGroupBox";
			this.SelectModeGroupBox.TabStop = false;
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// DeleteCollectivelyRadioButton
			// 
			resources.ApplyResources(this.DeleteCollectivelyRadioButton, "DeleteCollectivelyRadioButton");
			this.DeleteCollectivelyRadioButton.Name = "DeleteCollectivelyRadioButton";
			// 
			// AddCollectivelyRadioButton
			// 
			resources.ApplyResources(this.AddCollectivelyRadioButton, "AddCollectivelyRadioButton");
			this.AddCollectivelyRadioButton.Name = "AddCollectivelyRadioButton";
			// 
			// AddDeleteRadioButton
			// 
			resources.ApplyResources(this.AddDeleteRadioButton, "AddDeleteRadioButton");
			this.AddDeleteRadioButton.Name = "AddDeleteRadioButton";
			// 
			// SelectModeHelpButton
			// 
			resources.ApplyResources(this.SelectModeHelpButton, "SelectModeHelpButton");
			this.SelectModeHelpButton.Name = "SelectModeHelpButton";
			this.SelectModeHelpButton.Click += new System.EventHandler(this.SelectModeHelpButton_Click);
			// 
			// SelectModeOKButton
			// 
			this.SelectModeOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.SelectModeOKButton, "SelectModeOKButton");
			this.SelectModeOKButton.Name = "SelectModeOKButton";
			this.SelectModeOKButton.Click += new System.EventHandler(this.SelectModeOKButtonClick);
			// 
			// SelectModeCancelButton
			// 
			this.SelectModeCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.SelectModeCancelButton, "SelectModeCancelButton");
			this.SelectModeCancelButton.Name = "SelectModeCancelButton";
			// 
			// ChangeModeForm
			// 
			this.AcceptButton = this.SelectModeOKButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.SelectModeCancelButton;
			this.Controls.Add(this.SelectModeCancelButton);
			this.Controls.Add(this.SelectModeOKButton);
			this.Controls.Add(this.SelectModeHelpButton);
			this.Controls.Add(this.SelectModeGroupBox);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ChangeModeForm";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ChangeModeForm_Closing);
			this.Load += new System.EventHandler(this.ChangeModeForm_Load);
			this.SelectModeGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// OKボタンが押下された処理です。
		/// </summary>
		private void SelectModeOKButtonClick(object sender, System.EventArgs e)
		{
			// Lets ChangeModeForm_Closing skip its confirmation prompt; the button's DialogResult
			// of OK then closes the form.
			bOkFlg = true;
		}

		/// <summary>
		/// フォームクローズイベントです。
		/// Formを閉じる前に実行されます。
		/// </summary>
		private void ChangeModeForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// OKボタン未操作の場合のみ (Mono sets the OK button's DialogResult, and closes, before its Click handler runs)
			if (bOkFlg == false && DialogResult != DialogResult.OK)
			{
				// Reached by the Cancel button, the Escape key (CancelButton) or the title-bar
				// close. Button2 (No) is the default, so pressing Enter keeps the dialog.
				if (MessageBox.Show(
					this,
					FdResource.GetString("TeldaDor_String_MNWarningMsg1"),
					FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Warning,
					MessageBoxDefaultButton.Button2) == DialogResult.No)
				{
					// Cancelling the close leaves the dialog shown so a mode can still be picked.
					e.Cancel = true;
				}
			}
		}

		/// <summary>
		/// ヘルプボタンが押下された処理です。
		/// </summary>
		private void SelectModeHelpButton_Click(object sender, System.EventArgs e)
		{
			FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page2);
		}

		private void ChangeModeForm_Load(object sender, System.EventArgs e)
		{
			// Runs on Load, after InitializeComponent has applied the resource layout.
			FdComFunc.InitFormStyle(this);
		}

	}
}

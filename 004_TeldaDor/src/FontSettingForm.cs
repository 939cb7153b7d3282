/*
 * Shows a modal dialog that adds or edits one font or form entry for a printer. The user picks a
 * kind (PCL font, PCL form, PS font or PS form), a file, where it is stored, and for PCL kinds a
 * numeric ID. The results are written into an FdDevFontInfo object. The constructor fills the kind
 * and ID-mode combos, keeps the entry and device objects, and works out fdOptMode from the device.
 * The Load handler then builds the destination list from fdOptMode and selects starting values, so
 * SetOptMode must run first. Change events keep the ID controls and the OK button enabled or
 * disabled to match the input. The OK handler checks the input in a fixed order, then creates or
 * updates the entry, storing an automatically assigned ID negated, and sets DialogResult only once
 * every check has passed.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.Text;

namespace TeldaDor
{
	/// <summary>
	/// フォント設定ダイアログクラス
	/// </summary>
	public class FontSettingForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// フォント状態モード
		/// </summary>
		private enum FdFontMode
		{
			/// <summary>
			/// The order of these values matches the four items added to FontKindComboBox, so
			/// ToAddFontFormKind casts a value straight to a combo index: PCLFont 0, PCLForm 1,
			/// PSFont 2, PSForm 3.
			/// </summary>
			PCLFont,
			PCLForm,
			PSFont,
			PSForm
		}

		/// <summary>
		/// IDモード
		/// </summary>
		private enum FdIdMode
		{
			Auto,			// 自動入力
			Manual			// 手入力
		}

		/// <summary>
		/// 処理モード
		/// </summary>
		private enum FdOptMode
		{
			/// <summary>
			/// Unknown is the field's default value and remains when SetOptMode finds neither RAM
			/// nor HDD; in that case InitializeFontDestinationComboBox adds no items.
			/// </summary>
			Unknown,		// 未定(NONE)
			RAM,			// RAM
			RAMHDD,			// RAM＋ハードディスク
			HDD				// ハードディスク
		}
		
		/// <summary>
		/// フォント設定ダイアログの起動状態
		/// </summary>
		private enum StartupMode
		{
			/// <summary>
			/// Set by casting the constructor's uint mode argument; the three-argument constructor
			/// passes 0, which is AddDelete.
			/// </summary>
			AddDelete,			// メニューの追加
			AddCollectively,	// 一括追加(ドラッグ＆ドロップ)
			DeleteCollectively	// 一括削除
		};

        /// <summary>
        /// トレースクラス
        /// </summary>
        private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

        private System.Windows.Forms.Button     FontSettingCancelButton;
		private System.Windows.Forms.Button		FontSettingOKButton;
		private System.Windows.Forms.GroupBox	FontSettingGroupBox;
		private System.Windows.Forms.ComboBox	FontDestinationComboBox;
		private System.Windows.Forms.TextBox	FontIDTextBox;
		private System.Windows.Forms.ComboBox	FontIDComboBox;
		private System.Windows.Forms.Button		FontFileBrowseButton;
		private System.Windows.Forms.TextBox	FontFileTextBox;
		private System.Windows.Forms.ComboBox	FontKindComboBox;
		private System.Windows.Forms.Label		FontDestinationLabel;
		private System.Windows.Forms.Label		FontIDLabel;
		private System.Windows.Forms.Label		FontFileLabel;
		private System.Windows.Forms.Label		FontKindLabel;
		private System.Windows.Forms.Label		FontSettingCommentLabel;

		// フォントデバイス情報
		static private FdInfo fdInfo;

		// 処理モード
		private FdOptMode fdOptMode;

		// フォント状態情報
		public FdDevFontInfo fdDevFontInfo;

		// 起動モード
		private StartupMode stMode;

		// 旧フォントIDを保持する
		private int tmpNum = 0;

        /// <summary>
        /// ToolTip object
        /// </summary>
        private System.Windows.Forms.ToolTip toolTip1;
        /// <summary>
        /// Container that owns toolTip1 and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// HelpLinkLabel
        /// </summary>
        private System.Windows.Forms.LinkLabel FontSettingHelpLinkLabel;
        /// <summary>
        /// HelpProvider
        /// </summary>
        private System.Windows.Forms.HelpProvider helpProvider1;

		/// <summary>
		/// フォント設定ダイアログクラスのコンストラクタ
		/// </summary>
		/// <param name="f">フォント設定用のフォントデバイス情報</param>
		/// <param name="d">デバイス情報</param>
		/// <param name="i">フォントデバイス情報</param>
		public FontSettingForm(FdDevFontInfo f, FdDevInfo d, FdInfo i)
			:this (f, d, i, 0)
		{
		}

		/// <summary>
		/// フォント設定ダイアログクラスのコンストラクタ
		/// </summary>
		/// <param name="f">フォント設定用のフォントデバイス情報</param>
		/// <param name="d">デバイス情報</param>
		/// <param name="i">フォントデバイス情報</param>
		/// <param name="mode">ドロップモード</param>
		public FontSettingForm(FdDevFontInfo f, FdDevInfo d, FdInfo i, uint mode)
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();

			//----------------------------
			// コンボボックスに項目を追加する
			//----------------------------
			try
			{
                // These four items are added in this order on purpose: GetSelectedPdlType,
                // GetSelectedFileType and the PCL-only checks all read meaning from the index,
                // with 0 and 1 for PCL, 2 and 3 for PS, 0 and 2 for Font, and 1 and 3 for Macro.
                FontKindComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSKindMode1"));
                FontKindComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSKindMode2"));
                FontKindComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSKindMode3"));
                FontKindComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSKindMode4"));
				
				//----------------------------
				// プロパティ格納
				//----------------------------
				stMode = (StartupMode)mode;
                
				// The FSIDMode1 item is added only in AddDelete mode, so in the other startup
				// modes the combo holds just the FSIDMode2 item, at index 0.
				if (mode == 0)
				{
                    FontIDComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSIDMode1"));
				}
                FontIDComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSIDMode2"));

				// When f is null, fdDevFontInfo stays null, and the Load and OK code reads that as
				// adding a new entry. tmpNum keeps the original ID, which may be negative, so the
				// OK handler can compare the typed ID against Math.Abs(tmpNum).
				if (f != null)
				{
					fdDevFontInfo = f;

					tmpNum = fdDevFontInfo.Id;
				}

				// fdInfo is static, so all instances share it and the most recently constructed
				// dialog sets its value.
				fdInfo = i;

				//----------------------------
				// フォント配置先オプションを決定する
				//----------------------------
				SetOptMode(d);
			}
			catch
			{
				// A failure in any step is only traced, and the constructor returns normally, so
				// the dialog can open with combos that are only partly filled.
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontSettingForm] Exception");
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Disposing the container also releases toolTip1, which was created with it.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード 
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FontSettingForm));
            this.FontSettingCancelButton = new System.Windows.Forms.Button();
            this.FontSettingOKButton = new System.Windows.Forms.Button();
            this.FontSettingGroupBox = new System.Windows.Forms.GroupBox();
            this.FontDestinationComboBox = new System.Windows.Forms.ComboBox();
            this.FontIDTextBox = new System.Windows.Forms.TextBox();
            this.FontIDComboBox = new System.Windows.Forms.ComboBox();
            this.FontFileBrowseButton = new System.Windows.Forms.Button();
            this.FontFileTextBox = new System.Windows.Forms.TextBox();
            this.FontKindComboBox = new System.Windows.Forms.ComboBox();
            this.FontDestinationLabel = new System.Windows.Forms.Label();
            this.FontIDLabel = new System.Windows.Forms.Label();
            this.FontFileLabel = new System.Windows.Forms.Label();
            this.FontKindLabel = new System.Windows.Forms.Label();
            this.FontSettingCommentLabel = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.FontSettingHelpLinkLabel = new System.Windows.Forms.LinkLabel();
            this.helpProvider1 = new System.Windows.Forms.HelpProvider();
            this.FontSettingGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // FontSettingCancelButton
            // 
            this.FontSettingCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.FontSettingCancelButton, "FontSettingCancelButton");
            this.FontSettingCancelButton.Name = "FontSettingCancelButton";
            this.toolTip1.SetToolTip(this.FontSettingCancelButton, resources.GetString("TeldaDor_String_FontSettingCancelButton.ToolTip"));
            this.FontSettingCancelButton.Click += new System.EventHandler(this.FontSettingCancelButtonClick);
            // 
            // FontSettingOKButton
            // 
            resources.ApplyResources(this.FontSettingOKButton, "FontSettingOKButton");
            this.FontSettingOKButton.Name = "FontSettingOKButton";
            this.toolTip1.SetToolTip(this.FontSettingOKButton, resources.GetString("TeldaDor_String_FontSettingOKButton.ToolTip"));
            this.FontSettingOKButton.Click += new System.EventHandler(this.FontSettingOKButtonClick);
            // 
            // FontSettingGroupBox
            // 
            this.FontSettingGroupBox.Controls.Add(this.FontDestinationComboBox);
            this.FontSettingGroupBox.Controls.Add(this.FontIDTextBox);
            this.FontSettingGroupBox.Controls.Add(this.FontIDComboBox);
            this.FontSettingGroupBox.Controls.Add(this.FontFileBrowseButton);
            this.FontSettingGroupBox.Controls.Add(this.FontFileTextBox);
            this.FontSettingGroupBox.Controls.Add(this.FontKindComboBox);
            this.FontSettingGroupBox.Controls.Add(this.FontDestinationLabel);
            this.FontSettingGroupBox.Controls.Add(this.FontIDLabel);
            this.FontSettingGroupBox.Controls.Add(this.FontFileLabel);
            this.FontSettingGroupBox.Controls.Add(this.FontKindLabel);
            this.FontSettingGroupBox.Controls.Add(this.FontSettingCommentLabel);
            resources.ApplyResources(this.FontSettingGroupBox, "FontSettingGroupBox");
            this.FontSettingGroupBox.Name = "FontSettingGroupBox";
            this.FontSettingGroupBox.TabStop = false;
            // 
            // FontDestinationComboBox
            // 
            this.FontDestinationComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.FontDestinationComboBox, "FontDestinationComboBox");
            this.FontDestinationComboBox.Name = "FontDestinationComboBox";
            this.toolTip1.SetToolTip(this.FontDestinationComboBox, resources.GetString("TeldaDor_String_FontDestinationComboBox.ToolTip"));
            // 
            // FontIDTextBox
            // 
            resources.ApplyResources(this.FontIDTextBox, "FontIDTextBox");
            this.FontIDTextBox.Name = "FontIDTextBox";
            this.toolTip1.SetToolTip(this.FontIDTextBox, resources.GetString("TeldaDor_String_FontIDTextBox.ToolTip"));
            this.FontIDTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FontIDTextBoxKeyPress);
            this.FontIDTextBox.TextChanged += new System.EventHandler(this.FontIDTextBox_TextChanged);
            // 
            // FontIDComboBox
            // 
            this.FontIDComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.FontIDComboBox, "FontIDComboBox");
            this.FontIDComboBox.Name = "FontIDComboBox";
            this.toolTip1.SetToolTip(this.FontIDComboBox, resources.GetString("TeldaDor_String_FontIDComboBox.ToolTip"));
            this.FontIDComboBox.SelectedIndexChanged += new System.EventHandler(this.FontIDComboBoxSelectedIndexChanged);
            // 
            // FontFileBrowseButton
            // 
            resources.ApplyResources(this.FontFileBrowseButton, "FontFileBrowseButton");
            this.FontFileBrowseButton.Name = "FontFileBrowseButton";
            this.toolTip1.SetToolTip(this.FontFileBrowseButton, resources.GetString("TeldaDor_String_FontFileBrowseButton.ToolTip"));
            this.FontFileBrowseButton.Click += new System.EventHandler(this.FontFileBrowseButtonClick);
            // 
            // FontFileTextBox
            // 
            resources.ApplyResources(this.FontFileTextBox, "FontFileTextBox");
            this.FontFileTextBox.Name = "FontFileTextBox";
            this.toolTip1.SetToolTip(this.FontFileTextBox, resources.GetString("TeldaDor_String_FontFileTextBox.ToolTip"));
            this.FontFileTextBox.TextChanged += new System.EventHandler(this.FontFileTextBox_TextChanged);
            // 
            // FontKindComboBox
            // 
            this.FontKindComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.FontKindComboBox, "FontKindComboBox");
            this.FontKindComboBox.Name = "FontKindComboBox";
            this.toolTip1.SetToolTip(this.FontKindComboBox, resources.GetString("TeldaDor_String_FontKindComboBox.ToolTip"));
            this.FontKindComboBox.SelectedIndexChanged += new System.EventHandler(this.FontKindComboBoxSelectedIndexChnaged);
            // 
            // FontDestinationLabel
            // 
            resources.ApplyResources(this.FontDestinationLabel, "FontDestinationLabel");
            this.FontDestinationLabel.Name = "FontDestinationLabel";
            // 
            // FontIDLabel
            // 
            resources.ApplyResources(this.FontIDLabel, "FontIDLabel");
            this.FontIDLabel.Name = "FontIDLabel";
            // 
            // FontFileLabel
            // 
            resources.ApplyResources(this.FontFileLabel, "FontFileLabel");
            this.FontFileLabel.Name = "FontFileLabel";
            // 
            // FontKindLabel
            // 
            resources.ApplyResources(this.FontKindLabel, "FontKindLabel");
            this.FontKindLabel.Name = "FontKindLabel";
            // 
            // FontSettingCommentLabel
            // 
            resources.ApplyResources(this.FontSettingCommentLabel, "FontSettingCommentLabel");
            this.FontSettingCommentLabel.Name = "FontSettingCommentLabel";
            // 
            // FontSettingHelpLinkLabel
            // 
            resources.ApplyResources(this.FontSettingHelpLinkLabel, "FontSettingHelpLinkLabel");
            this.FontSettingHelpLinkLabel.Name = "FontSettingHelpLinkLabel";
            this.FontSettingHelpLinkLabel.TabStop = true;
            this.toolTip1.SetToolTip(this.FontSettingHelpLinkLabel, resources.GetString("TeldaDor_String_FontSettingHelpLinkLabel.ToolTip"));
            this.FontSettingHelpLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.FontSettingHelpLinkLabel_LinkClicked);
            // 
            // FontSettingForm
            // 
            this.AcceptButton = this.FontSettingOKButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.FontSettingCancelButton;
            this.Controls.Add(this.FontSettingHelpLinkLabel);
            this.Controls.Add(this.FontSettingCancelButton);
            this.Controls.Add(this.FontSettingOKButton);
            this.Controls.Add(this.FontSettingGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.helpProvider1.SetHelpKeyword(this, resources.GetString("TeldaDor_String_$this.HelpKeyword"));
            this.helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FontSettingForm";
            this.helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Load += new System.EventHandler(this.FontSettingForm_Load);
            this.FontSettingGroupBox.ResumeLayout(false);
            this.FontSettingGroupBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
		#endregion

		/// <summary>
		/// フォント設定ダイアログを初期化する
		/// </summary>
		private void InitializeFontSettingForm()
		{
			// Setting SelectedIndex here fires the change handlers. For a new entry,
			// FontIDComboBox becomes 0 while no kind is selected yet, so its handler writes
			// GetNextFontID; then FontKindComboBox becomes 0, which runs UpdateEnableControl and
			// CheckOKButtun, and the OK button stays disabled because the file box is still empty.
			try
			{
				//----------------------------
				// フォント配置先コンボボックスアイテム初期化
				//----------------------------
				InitializeFontDestinationComboBox();

				// Gives the help provider its namespace before any branch runs, so F1 help works
				// for both adding and editing.
				helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();

				//----------------------------
				// 初期化（情報にnullが渡されてきた場合は新規に追加するフォント情報のため、
				//          フォント配置先を除く全ての要素を初期化する。
				//----------------------------
				if (fdDevFontInfo == null)
				{
					//----------------------------
					// フォントIDコンボボックスを自動入力にする
					//----------------------------
					FontIDComboBox.SelectedIndex = 0;

					//----------------------------
					// フォント配置先コンボボックスを選択する
					//----------------------------
					FontDestinationComboBox.SelectedIndex = fdOptMode == FontSettingForm.FdOptMode.RAMHDD ? ToAddFontDestination(FdSource.Hdd) : 0;

					//----------------------------
					// フォントIDテキストボックスを自動入力にする
					//----------------------------
					FontIDTextBox.Text = fdInfo.GetNextFontID().ToString();

					//----------------------------
					// プリンタ言語コンボボックスを選択する
					//----------------------------
					FontKindComboBox.SelectedIndex = 0;
				}
				//----------------------------
				// 更新（フォントデバイス情報が渡されてきた場合はフォント情報を更新するため、
				//       フォントファイル名とフォント配置先は表示だけ)
				//----------------------------
				else
				{
					//----------------------------
					// プリンタ言語コンボボックスを選択する
					//----------------------------
					FontKindComboBox.SelectedIndex = ToAddFontFormKind(fdDevFontInfo.PdlType, fdDevFontInfo.FileType);

					//----------------------------
					// フォントファイルテキストボックスを自動入力にする
					//----------------------------
					FontFileTextBox.Text = fdDevFontInfo.Name;

					//----------------------------
					// フォントIDコンボボックスにアイテムを追加、または選択する
					//----------------------------
					if (fdDevFontInfo.PdlType == FdPdlType.PS)
					{
						// PSは常に自動入力（アイテム追加なし）
						FontIDComboBox.SelectedIndex = 0;
					}
					else
					{
						// For PCL entries a negative stored Id marks an automatically assigned ID
						// and selects index 0; zero or a positive Id selects index 1. Selecting
						// index 0 fires the ID handler, which may read an ID from the file, but
						// the text set just below overwrites it with the stored value.
						FontIDComboBox.SelectedIndex = fdDevFontInfo.Id < 0 ? 0 : 1;
					}

					//----------------------------
					// フォント配置先コンボボックスを選択する
					//----------------------------
					FontDestinationComboBox.SelectedIndex = ToAddFontDestination(fdDevFontInfo.Source);

					//----------------------------
					// フォントIDテキストボックスを自動入力にする
					//----------------------------
					int num = fdDevFontInfo.Id < 0 ? fdDevFontInfo.Id * -1 : fdDevFontInfo.Id;
					// Shows the absolute value, so a stored Id of -12 shows as 12 while index 0 is
					// selected; the sign is put back by the OK handler from the combo choice.
					FontIDTextBox.Text = num.ToString();
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.InitializeFontSettingForm] Exception");
			}
		}

		/// <summary>
		/// フォントファイルエクスプローラフィルタの決定判定
		/// </summary>
		/// <returns>フォントファイルフィルタ文字列</returns>
		private string GetFontFileBrowseFilter()
		{
			try
			{
                String str = null;
                // Picks the OpenFileDialog filter string from the kind index; an index of -1 (no
                // selection) or anything outside 0 to 3 is traced and returns null.
                switch (FontKindComboBox.SelectedIndex)
                {
                    case 0:
                        str = FdResource.GetString("TeldaDor_String_FSPCLFontFilter");
                        break;
                    case 1:
                        str = FdResource.GetString("TeldaDor_String_FSPCLFormFilter");
                        break;
                    case 2:
                        str = FdResource.GetString("TeldaDor_String_FSPSFontFilter");
                        break;
                    case 3:
                        str = FdResource.GetString("TeldaDor_String_FSPSFormFilter");
                        break;
                    default:
                        Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetFontFileBrowseFilter] Invalid SelectedIndex : " + FontKindComboBox.SelectedIndex);
                        break;
                }

				return str;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetFontFileBrowseFilter] Exception");
				return null;
			}
		}

		/// <summary>
		/// フォントファイルのファイルブラウザボタンをクリックした時（イベント処理）
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">イベント引数</param>
		private void FontFileBrowseButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				// A new dialog is created on every click and disposed after use.
				OpenFileDialog arOpenFile = new OpenFileDialog();

				//----------------------------
				// フィルタを決定する
				//----------------------------
				arOpenFile.Filter = GetFontFileBrowseFilter();

				// ファイル選択ダイアログを起動する
				if (arOpenFile.ShowDialog() == DialogResult.OK)
				{
					Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontFileBrowseButtonClick] FileName : " + arOpenFile.FileName);

					FontFileTextBox.Text = arOpenFile.FileName;

					//フォント自動割り当ての場合
					if (FontKindComboBox.SelectedIndex == 0 || FontKindComboBox.SelectedIndex == 1)
					{
						// Only in ID-mode index 0 is the ID read from the chosen file. The second
						// argument is 1 when the device's PCL5 control type is Peerless and 0
						// otherwise. A result of -1 makes the code fall back to
						// fdInfo.GetNextFontID().
						if (FontIDComboBox.SelectedIndex == 0)
						{
							KMFnt2Data.Fnt2Data apFontDL = new KMFnt2Data.Fnt2Data();
							long fontId = apFontDL.GetIDFromFile(arOpenFile.FileName, (fdInfo.GetCurConDevInfo().GetPdlCtrlType(FdPdlType.PCL5) == FdCtrlType.Peerless)?1:0);
							if (-1 == fontId)
							{
								FontIDTextBox.Text = fdInfo.GetNextFontID().ToString();
							}
							else
							{
								FontIDTextBox.Text = fontId.ToString();
							}
						}
					}
					// PCL kinds need both a file and an ID before OK is enabled, while PS kinds
					// need only the file.
					if (FontKindComboBox.SelectedIndex == 0 || FontKindComboBox.SelectedIndex == 1)
					{
						if (0 < FontIDTextBox.Text.Length)
							FontSettingOKButton.Enabled = true;
					}
					else
						FontSettingOKButton.Enabled = true;
				}

				// ファイル選択ダイアログのリソースを解放する
				arOpenFile.Dispose();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontFileBrowseButtonClick] Exception");
			}
		}

		/// <summary>
		/// フォント設定OKボタンをクリックした時（イベント処理）
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">イベント引数</param>
		private void FontSettingOKButtonClick(object sender, System.EventArgs e)
		{
			// Checks run in this order: destination text, kind text, file path present, file
			// exists, file content matches the kind, then the PCL ID rules. Each failure shows a
			// message and returns without setting DialogResult. The OK button has no DialogResult
			// of its own, so the dialog stays open.
			try
			{
				//----------------------------
				// 入力データ整合性(フォント配置先が不正な場合)
				//----------------------------
				if (FontDestinationComboBox.Text != FdResource.GetString("TeldaDor_String_FSDestMode1")
                    && FontDestinationComboBox.Text != FdResource.GetString("TeldaDor_String_FSDestMode2"))
				{
					// The destination is checked by comparing the shown text with the two resource
					// strings, not by index.
					MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg3"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return ;
				}

				//----------------------------
				// 入力データ整合性(プリンタ言語が不正な場合)
				//----------------------------
				if (FontKindComboBox.Text != FdResource.GetString("TeldaDor_String_FSKindMode1")
                        && FontKindComboBox.Text != FdResource.GetString("TeldaDor_String_FSKindMode2")
                                && FontKindComboBox.Text != FdResource.GetString("TeldaDor_String_FSKindMode3")
                                        && FontKindComboBox.Text != FdResource.GetString("TeldaDor_String_FSKindMode4"))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg4"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return ;
				}

				//----------------------------
				// 入力データ整合性(フォントファイル名が不正な場合)
				//----------------------------
				if (FontFileTextBox.Text.Length == 0)
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return ;
				}

				// 指定したパスにファイルは実在しない場合
				if (System.IO.File.Exists(FontFileTextBox.Text) == false)
				{
					// File.Exists also returns false for paths it cannot check, such as ones it
					// lacks access to, so the same message covers those cases.
					MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return ;
				}

				//----------------------------
				// 入力データを取得する
				//----------------------------
				// プリンタ言語
				FdPdlType pdlType = GetSelectedPdlType();
				// ファイル種別
				FdFileType fileType = GetSelectedFileType();
				// フォントファイル
				string fontFile = FontFileTextBox.Text;

				// フォントファイルのフォーマットをチェックする
				KMFnt2Data.Fnt2Data apCheckFormat = new KMFnt2Data.Fnt2Data();
				// The expected file format comes from the selected language and file type;
				// IsFileFormat then checks the file against it, and each format has its own
				// warning.
				KMFnt2Data.eFileFormat checkFileFormat = FdComFunc.GetFileFormat(pdlType,fileType);
				if( false == ( apCheckFormat.IsFileFormat(fontFile, checkFileFormat) ) ){
					switch ( checkFileFormat ) {
						case KMFnt2Data.eFileFormat.PCL_FONT:				//PCLフォント
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg5"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							break;
						case KMFnt2Data.eFileFormat.PCL_FORM:				//PCLフォーム
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg6"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							break;
						case KMFnt2Data.eFileFormat.POST_SCRIPT_FONT:		//PSフォント
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg7"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							break;
						case KMFnt2Data.eFileFormat.POST_SCRIPT_FORM:		//PSフォーム
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg8"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
							break;
						default:
							Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat : "+checkFileFormat);
							break;
					}
					// Returns whether or not a message was shown, so an unexpected format value
					// from the default case also stops the save, silently.
					return;
				}
				
				// フォント配置先
				FdSource source = GetSelectedSource();
				// フォントID「ID番号」
				ushort fontID = 0;
				// フォントID「一時ID番号F」
				bool lastIDFlg = true;
				
				//フォント自動割り当ての場合
				if (FontKindComboBox.SelectedIndex == 0 || FontKindComboBox.SelectedIndex == 1)
				{
					//ID未入力
					if (FontIDTextBox.Text.Length == 0)
					{
						// Only PCL kinds reach here; PS kinds skip all ID checks and keep fontID 0
						// and lastIDFlg true.
						MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}

					//数値化
					int intNum = System.Convert.ToInt32(FontIDTextBox.Text, 10);
                    // Text that is not a base-10 int makes Convert.ToInt32 throw; the outer catch
                    // only traces it, so the dialog stays open with no message. The accepted range
                    // is 0 to 32767, for example 40000 is rejected, so the value fits both the
                    // ushort cast and its negation in an int.
                    if (intNum > short.MaxValue || intNum < 0)
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}

					//IDが以前のIDと異なっている場合
					if (intNum != Math.Abs(tmpNum))
					{
						//確認メッセージの表示フラグ
						bool confirmFlg = true;

						//追加・更新時のみ確認メッセージ表示
						if (fdInfo.ExistFontID(intNum, GetSelectedFileType()))
						{
							// These checks run only when the ID differs from Math.Abs(tmpNum). For
							// a new entry tmpNum is 0, so only a nonzero ID is checked. If
							// ExistFontID reports the ID, the user can choose Cancel to stop or OK
							// to go on.
							DialogResult ans = MessageBox.Show(
								FdResource.GetString("TeldaDor_String_FSWarningMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation);

							if (ans == DialogResult.Cancel)
								return ;

							// confirmFlg becomes false only after the user accepted the warning
							// above, and it is then passed to ExistLstFontID.
							confirmFlg = false;
						}

						//IDが既に使用されていないか
						if (fdInfo.ExistLstFontID(intNum, GetSelectedFileType(), confirmFlg))
						{
							// Unlike the earlier warning, this one cannot be overridden; the save
							// stops.
							MessageBox.Show(
								FdResource.GetString("TeldaDor_String_FSWarningMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OK, MessageBoxIcon.Stop);
							return ;
						}
					}

					// フォントID「ID番号」
					fontID = (ushort)(intNum);

                    // フォントID「一時ID番号F」
                    if (FontIDComboBox.SelectedIndex != 0)
                    {
                        // Any ID-mode index other than 0 stores the ID as entered, without
                        // negation.
                        lastIDFlg = false;
                    }
                    else
                    {
                        // Index 0 makes the ID stored negated below, which
                        // InitializeFontSettingForm reads back as index 0.
                        lastIDFlg = true;
                    }
				}

				//----------------------------
				// フォント状態モードと一致しているか確認する
				//----------------------------
				if (fdDevFontInfo == null)
				{
					// A new entry is created only when none was passed in; an existing entry keeps
					// its ExecFlags and is changed in place, so the caller's object sees the new
					// values.
					fdDevFontInfo = new FdDevFontInfo();

					fdDevFontInfo.ExecFlags = FdExecFlags.Adding;
				}

				//----------------------------
				// フォントデータに反映する
				//----------------------------
				fdDevFontInfo.PdlType = pdlType;
				fdDevFontInfo.FileType = fileType;
				fdDevFontInfo.Name = fontFile;
				fdDevFontInfo.Source = source;
				// Worked values: ID 12 with index 0 is stored as -12, with index 1 as 12, and a PS
				// kind stores 0 because fontID stays 0 and -0 is 0.
				fdDevFontInfo.Id =  lastIDFlg == true ? -fontID : fontID;

				// Setting DialogResult closes the modal dialog; the caller reads the result from
				// the public fdDevFontInfo field.
				DialogResult = DialogResult.OK;
			}
			catch
			{
				// All failures during the checks or the update are only traced, and DialogResult
				// is not set, so the dialog stays open.
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontSettingOKButtonClick] Exception");
			}
		}

		/// <summary>
		/// フォント設定キャンセルボタンをクリックした時（イベント処理）
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">イベント引数</param>
		private void FontSettingCancelButtonClick(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// フォント設定コントロールの表示状態と有効無効を設定する
		/// </summary>
		private void UpdateEnableControl()
		{
			// Sets enablement as follows: PCL kind in AddDelete mode enables the ID combo and
			// enables the ID text only at index 1; PCL kind in other modes disables the combo and
			// always enables the text; PS kinds disable both.
			try
			{
				// プリンタ言語がPCLの場合
				if (FontKindComboBox.SelectedIndex == 0 || FontKindComboBox.SelectedIndex == 1)
				{
					//起動モードがメニューの追加の場合
					if (stMode == StartupMode.AddDelete)
					{
						//----------------------------
						// フォントID
						//----------------------------
						FontIDComboBox.Enabled = true;

						//----------------------------
						// フォント番号
						//----------------------------
						if (FontIDComboBox.SelectedIndex == 1)
						{
							FontIDTextBox.Enabled = true;
						}
						else
						{
							FontIDTextBox.Enabled = false;
						}
					}
					//一括追加(ドラッグ＆ドロップ)の場合
					else {
						//----------------------------
						// フォントID
						//----------------------------
						FontIDComboBox.Enabled = false;

						//----------------------------
						// フォント番号
						//----------------------------
						FontIDTextBox.Enabled = true;
					}
				}
				// プリンタ言語がPSの場合
				else
				{
					//----------------------------
					// フォントID
					//----------------------------
					FontIDComboBox.Enabled = false;

					//----------------------------
					// フォント番号
					//----------------------------
					FontIDTextBox.Enabled = false;
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.UpdateEnableControl] Exception");
			}
		}

		/// <summary>
		/// デバイス情報のプリンタ言語情報をフォントファイル形式に変換する
		/// </summary>
		/// <param name="pdlType">プリンタ言語</param>
		/// <param name="fileType">ファイルタイプ</param>
		/// <returns>フォントファイル形式</returns>
		private int ToAddFontFormKind(FdPdlType pdlType, FdFileType fileType)
		{
			// Maps a stored language and file type to a kind index; any pair it does not know is
			// traced and gives PCLFont, index 0.
			try
			{
				// 失敗したらPCL固定フォントを返す
				FdFontMode retMode = FdFontMode.PCLFont;

				switch (pdlType)
				{
					case FdPdlType.PCL5:
						if (fileType == FdFileType.Font)
							retMode = FdFontMode.PCLFont;
						else if (fileType == FdFileType.Macro)
							retMode = FdFontMode.PCLForm;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontFormKind] Invalid Mode (PdlType : {0}, FileType : {1}", pdlType, fileType));
						break;

					case FdPdlType.PS:
						if (fileType == FdFileType.Font)
							retMode = FdFontMode.PSFont;
						else if (fileType == FdFileType.Macro)
							retMode = FdFontMode.PSForm;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontFormKind] Invalid Mode (PdlType : {0}, FileType : {1}", pdlType, fileType));
						break;

					default:
						Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontFormKind] Invalid Mode (PdlType : {0}, FileType : {1}", pdlType, fileType));
						break;
				}

				// The cast works because FdFontMode is declared in combo order; for example PS
				// with Macro gives PSForm, which is index 3.
				return (int)retMode;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.ToAddFontFormKind] Exception");
				return 0;
			}
		}

		/// <summary>
		/// デバイス情報のフォント配置先情報をフォント配置先コンボボックス情報に変換する
		/// </summary>
		/// <param name="source">フォント配置先</param>
		/// <returns>フォント配置先コンボボックス情報</returns>
		private int ToAddFontDestination(FdSource source)
		{
			// The destination index depends on fdOptMode because the list order differs by mode.
			// In RAMHDD the HDD item is first and RAM second, so RAMHDD with Ram gives 1. A source
			// that does not fit the mode is traced and gives 0.
			try
			{
				int retSource = 0;
				switch (fdOptMode)
				{
					case FdOptMode.RAM:
						if (source == FdSource.Ram)
							retSource = 0;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontDestination] Invalid fdOptMode (source : {0}, fdOptMode : {1}", source, fdOptMode));
						break;

					case FdOptMode.RAMHDD:
						if (source == FdSource.Ram)
							retSource = 1;
						else if (source == FdSource.Hdd)
							retSource = 0;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontDestination] Invalid fdOptMode (source : {0}, fdOptMode : {1}", source, fdOptMode));
						break;

					case FdOptMode.HDD:
						if (source == FdSource.Hdd)
							retSource = 0;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontDestination] Invalid fdOptMode (source : {0}, fdOptMode : {1}", source, fdOptMode));
						break;

					default:
						Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.ToAddFontDestination] Invalid fdOptMode (source : {0}, fdOptMode : {1}", source, fdOptMode));
						break;
				}

				return retSource;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.ToAddFontDestination] Exception");
				return 0;
			}
		}

		/// <summary>
		/// プリンタ言語判定
		/// </summary>
		/// <returns>プリンタ言語</returns>
		private FdPdlType GetSelectedPdlType()
		{
			try
			{
				FdPdlType retPdlType = FdPdlType.Unknown;

				// Indices 0 and 1 map to PCL5 and 2 and 3 to PS; -1 or anything else gives
				// Unknown.
				int selIndex = FontKindComboBox.SelectedIndex;
				if( selIndex == 0 || selIndex == 1 )
					retPdlType = FdPdlType.PCL5;
				else if( selIndex == 2 || selIndex == 3 )
					retPdlType = FdPdlType.PS;
				else
					Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetSelectedPdlType] Invalid Index : "+selIndex);

				return retPdlType;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetSelectedPdlType] Exception");
				return FdPdlType.Unknown;
			}
		}

		/// <summary>
		/// ファイルタイプ判定
		/// </summary>
		/// <returns>ファイルタイプ</returns>
		private FdFileType GetSelectedFileType()
		{
			try
			{
				FdFileType retFileType = FdFileType.Unknown;

				// Indices 0 and 2 map to Font and 1 and 3 to Macro, following the PCL/PS pairs in
				// FontKindComboBox.
				int selIndex = FontKindComboBox.SelectedIndex;
				if( selIndex == 0 || selIndex == 2 )
					retFileType = FdFileType.Font;
				else if( selIndex == 1 || selIndex == 3 )
					retFileType = FdFileType.Macro;
				else
					Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetSelectedFileType] Invalid Index : "+selIndex);

				return retFileType;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetSelectedFileType] Exception");
				return FdFileType.Unknown;
			}
		}

		/// <summary>
		/// フォント配置先判定
		/// </summary>
		/// <returns>フォント配置先</returns>
		private FdSource GetSelectedSource()
		{
			try
			{
				// This is the inverse of ToAddFontDestination for the same fdOptMode, so an edited
				// entry keeps its source when OK is pressed unchanged; for example RAMHDD at index
				// 1 gives Ram.
				int fontDestinationIndex = FontDestinationComboBox.SelectedIndex;

				FdSource retSource = FdSource.Unknown;
				
				//----------------------------
				// 処理モード
				//----------------------------
				switch (fdOptMode)
				{
					// RAM
					case FdOptMode.RAM:
						// RAM
						if (fontDestinationIndex == 0)
							retSource = FdSource.Ram;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.GetSelectedSource] Invalid fdOptMode (index : {0}, fdOptMode : {1}", fontDestinationIndex, fdOptMode));
						break;

					// RAM＋ハードディスク
					case FdOptMode.RAMHDD:
						// ハードディスクエリア
						if (fontDestinationIndex == 0)
							retSource = FdSource.Hdd;
						// RAM
						else if (fontDestinationIndex == 1)
							retSource = FdSource.Ram;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.GetSelectedSource] Invalid fdOptMode (index : {0}, fdOptMode : {1}", fontDestinationIndex, fdOptMode));
						break;

					// ハードディスク
					case FdOptMode.HDD:
						// ハードディスクエリア
						if (fontDestinationIndex == 0)
							retSource = FdSource.Hdd;
						else
							Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.GetSelectedSource] Invalid fdOptMode (index : {0}, fdOptMode : {1}", fontDestinationIndex, fdOptMode));
						break;

					default:
						Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.GetSelectedSource] Invalid fdOptMode (index : {0}, fdOptMode : {1}", fontDestinationIndex, fdOptMode));
						break;
				}

				return retSource;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.GetSelectedSource] Exception");
				return FdSource.Unknown;
			}
		}
		
		/// <summary>
		/// フォントID種別項目のインデックスが変わった時（イベント処理）
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">イベント引数</param>
		private void FontKindComboBoxSelectedIndexChnaged(object sender, System.EventArgs e)
		{
			try
			{
				//-------------------------
				// フォントID種別項目のインデックスが変わった時にコントロールの表示を
				// 制御する
				//-------------------------
				UpdateEnableControl();

				// Runs after UpdateEnableControl because switching between PCL and PS changes
				// whether an ID is required for OK.
				CheckOKButtun();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontKindComboBoxSelectedIndexChnaged] Exception");
			}
		}

		/// <summary>
		/// フォントID項目のインデックスが変わった時（イベント処理）
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">イベント引数</param>
		private void FontIDComboBoxSelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				//----------------------------
				// フォントIDコンボボックスが自動入力なら、フォントIDテキストボックスを自動入力にする
				//----------------------------
				if (FontIDComboBox.SelectedIndex == 0)
				{
					//フォント自動割り当ての場合
					int fontKind = FontKindComboBox.SelectedIndex;
					// Switching to index 0 replaces any typed ID. PCL kinds read the ID from the
					// current file text, falling back to the next free ID on -1; PS kinds, or no
					// kind selected, always take the next free ID.
					if (fontKind == 0 || fontKind == 1)
					{
						KMFnt2Data.Fnt2Data apFontDL = new KMFnt2Data.Fnt2Data();
						long fontId = apFontDL.GetIDFromFile(FontFileTextBox.Text, (fdInfo.GetCurConDevInfo().GetPdlCtrlType(FdPdlType.PCL5) == FdCtrlType.Peerless)?1:0);
						if (-1 == fontId)
						{
							FontIDTextBox.Text = fdInfo.GetNextFontID().ToString();
						}
						else
						{
							FontIDTextBox.Text = fontId.ToString();
						}
					}
					else
					{
						FontIDTextBox.Text = fdInfo.GetNextFontID().ToString();
					}
				}

				//-------------------------
				// コントロールの表示を制御する
				//-------------------------
				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontIDComboBoxSelectedIndexChanged] Exception");
			}
		}

		/// <summary>
		/// フォント配置先コンボボックスアイテム初期化
		/// </summary>
		private void InitializeFontDestinationComboBox()
		{
			try
			{
				// Cleared first so a repeated call does not duplicate items.
				FontDestinationComboBox.Items.Clear();

				switch (fdOptMode)
				{
					case FdOptMode.RAM:
                        // Only FSDestMode1 is listed, and GetSelectedSource maps its index 0 to
                        // Ram.
                        FontDestinationComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSDestMode1"));
						break;

					case FdOptMode.RAMHDD:
                        // FSDestMode2 comes first so index 0 maps to Hdd and index 1 to Ram in
                        // both GetSelectedSource and ToAddFontDestination.
                        FontDestinationComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSDestMode2"));
                        FontDestinationComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSDestMode1"));
						break;

					case FdOptMode.HDD:
                        FontDestinationComboBox.Items.Add(FdResource.GetString("TeldaDor_String_FSDestMode2"));
						break;

					default:
						Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.InitializeFontDestinationComboBox] Invalid fdOptMode : "+fdOptMode);
						break;
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.InitializeFontDestinationComboBox] Exception");
			}
		}

		/// <summary>
		/// 処理モード設定
		/// </summary>
		/// <param name="d">デバイス情報</param>
		private void SetOptMode(FdDevInfo d)
		{
			// The result decides the destination list and the index mapping, so it must be set
			// before the Load handler runs.
			try
			{
				// 一括追加(ドラッグ＆ドロップ)の場合はRAM＋ハードのはず
				if (stMode == StartupMode.AddCollectively)
				{
					// In AddCollectively mode the device object is not read at all; only the other
					// startup modes query it.
					fdOptMode = FdOptMode.RAMHDD;
				}

				// メニューの追加の場合
				else
				{
					// RAMを搭載しているか
					bool bRAM = d.IsInstalledRAM();
					// HDDを搭載しているか
					bool bHDD = d.IsInstalledHdd();

					// RAMだけ
					if (bRAM == true && bHDD == false)
					{
						fdOptMode = FdOptMode.RAM;
					}
					// RAMとHDD
					else if (bRAM == true && bHDD == true)
					{
						fdOptMode = FdOptMode.RAMHDD;
					}
					// HDDだけ
					else if (bRAM == false && bHDD == true)
					{
						fdOptMode = FdOptMode.HDD;
					}
					else
					{
						// With neither RAM nor HDD installed, fdOptMode stays Unknown, and the
						// destination list will be empty.
						Trace.WriteLineIf(trcSwitch.TraceError, string.Format("[FontSettingForm.SetOptMode] Error Option (bRAM = {0}, bHDD = {1})", bRAM, bHDD));
					}
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.SetOptMode] Exception");
			}
		}

		/// <summary>
		/// フォントID番号テキストボックスキー押下時
		/// </summary>
		/// <param name="sender">イベント送信先</param>
		/// <param name="e">キープレスイベント</param>
		private void FontIDTextBoxKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Accepts the characters '0' to '9' (0x30 to 0x39) and Backspace (0x08); setting
			// Handled to true drops any other key before it reaches the text box.
			try
			{
				// 押下されたキーが0～9および⇐以外のキーだった場合
				if(Convert.ToInt32(e.KeyChar) < 0x30
					|| Convert.ToInt32(e.KeyChar) > 0x39 )
				{
					// Backspaceキー判定
					if (Convert.ToInt32(e.KeyChar) != 0x08)
						e.Handled = true;	//押下キーを取消す
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[FontSettingForm.FontIDTextBoxKeyPress] Exception");
			}
		}

        /// <summary>
        /// フォント設定ダイアログ初期化時の処理
        /// </summary>
        private void FontSettingForm_Load(object sender, EventArgs e)
        {
            // Resources are applied first, then the shared form style, and only then the field
            // values, which depend on fdOptMode set in the constructor.
            myFormResourceSetting();
            FdComFunc.InitFormStyle(this);

            //----------------------------
            // フォント設定ダイアログの初期化
            //----------------------------
            InitializeFontSettingForm();
        }

        /// <summary>
        /// Any change to the file path, whether typed, from Browse or set during init, rechecks the
        /// OK button.
        /// </summary>
        private void FontFileTextBox_TextChanged(object sender, EventArgs e)
        {
            CheckOKButtun();
        }

        /// <summary>
        /// ID edits, including those made by the auto-ID code, also recheck the OK button.
        /// </summary>
        private void FontIDTextBox_TextChanged(object sender, EventArgs e)
        {
            CheckOKButtun();
        }

        /// <summary>
        /// For PCL kinds (indices 0 and 1) OK needs both a non-empty ID and a non-empty file path;
        /// for any other index, including -1, only the file path is needed.
        /// </summary>
        private void CheckOKButtun()
        {
            if (FontKindComboBox.SelectedIndex == 0 || FontKindComboBox.SelectedIndex == 1)
            {
                if (0 < FontIDTextBox.Text.Length && 0 < FontFileTextBox.Text.Length)
                    FontSettingOKButton.Enabled = true;
                else
                    FontSettingOKButton.Enabled = false;
            }
            else
            {
                if (0 < FontFileTextBox.Text.Length)
                    FontSettingOKButton.Enabled = true;
                else
                    FontSettingOKButton.Enabled = false;
            }
        }

        /// <summary>
        /// Both branches open the same help topic.
        /// </summary>
        private void FontSettingHelpLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Show help.
            if (fdDevFontInfo == null)
                FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page8);
            else
                FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page8);
        }

        /// <summary>
        /// フォーム毎のリソースを設定する
        /// </summary>
        private void myFormResourceSetting()
        {
            // Delays are in milliseconds: a tip stays up for 5 seconds, appears after 1 second,
            // and 0.5 seconds separate tips when moving between controls. ShowAlways shows tips
            // even when the form is not active.
            toolTip1.AutoPopDelay = 5000;
            toolTip1.InitialDelay = 1000;
            toolTip1.ReshowDelay = 500;
            toolTip1.ShowAlways = true;

            // フォームのTextを読み込む
            this.Text = FdResource.GetString(this.GetType().ToString());

            // The form's full type name is the key for its title above, and it is passed with the
            // control tree and toolTip1 to FdResource.ResourceSetting.
            FdResource.ResourceSetting(this.Controls, toolTip1, this.GetType().ToString());
        }
	}
}

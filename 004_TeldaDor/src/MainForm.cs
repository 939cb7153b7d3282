/*
 * Runs a desktop tool that adds fonts and forms to networked devices and deletes them, working
 * through an OpenApiSDKv3 client wrapped by FdSDKIF. Main reads the display language and debug
 * flags, parses any command-line device, and asks for a startup mode. It then initialises the SDK,
 * loads the saved device lists into the static fdInfo, can connect to the argument device and
 * fetch its fonts, and finally runs MainForm. The form shows only the tab page for the static
 * startupMode: single-device add/delete, add to many devices, or delete from many devices. Every
 * device operation goes connect (DevConnect), admin login (DevLogin), a modal OpenAPISDKIFForm
 * job, then logout or disconnect and saving DevInfoList. List sorting is shared between click
 * handlers and nested comparers through static column fields.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Threading;
using System.Globalization;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections;
using System.Security.Principal;

using TeldaDor;
using KMFnt2Data;

using DRADEVIO.OpenApiSDKv3.Outer;
using DRADEVIO.OpenApiSDKv3.Struct;

namespace TeldaDor {
	/// <summary>
	/// All state that must outlive a single form instance is static: fdInfo, the startup mode, the
	/// debug flags and the sort columns. Main fills that state before the form exists, and the
	/// static DevConnect and DevLogin read it without a form reference.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form {

        #region "Member Variables"
		/// <summary>
		/// These are bit flags tested against DbgFlags; in this class only FDDBG_IGNORE_ARG is
		/// tested that way. The 256, 512 and 1024 values are also ORed into FdDevInfo.Attribute as
		/// per-device progress marks: 512 after a successful connect, 1024 after a successful admin
		/// login, and 256 for a device confirmed as a target of a collective add or delete.
		/// </summary>
		public const uint FDDBG_IGNORE_ARG = 1u;
		public const uint FDDBG_SDK_LOGOUT = 2u;
		public const uint FDDBG_SDK_SENDJOB_DUMMY = 256u;
		public const uint FDDBG_SDK_SDK_SEARCH_DUMMY = 512u;
		public const uint FDDBG_SDK_SDK_CONNECT_DUMMY = 1024u;
		public const uint FDDBG_SDK_GETDEV_DUMMY = 2048u;
		public const uint FDDBG_SDK_SDK_GETFONT_DUMMY = 4096u;

		private System.Windows.Forms.MainMenu MainMenu;
		private System.Windows.Forms.MenuItem MenuItemFile;
		private System.Windows.Forms.MenuItem MenuItemHelp;
		private System.Windows.Forms.MenuItem MenuItemSave;
		private System.Windows.Forms.MenuItem MenuItemSeparateLine;
		private System.Windows.Forms.MenuItem MenuItemExit;
		private System.Windows.Forms.MenuItem MenuItemSavePCLFontList;
		private System.Windows.Forms.MenuItem MenuItemSavePSFormList;
		private System.Windows.Forms.MenuItem MenuItemFontDLHelp;
		private System.Windows.Forms.MenuItem MenuItemAboutFontDL;
		private System.Windows.Forms.ImageList ListViewImageList;
		private System.Windows.Forms.TextBox DeviceNameTextBox;
		private System.Windows.Forms.Label DeviceNameLabel;
		private System.Windows.Forms.ComboBox FontFormListComboBox;
		private System.Windows.Forms.Label FontFormListLabel;
		private System.Windows.Forms.ListView FontFormListView;
		private System.Windows.Forms.Button DeleteFontFormButton;
		private System.Windows.Forms.Button AddFontFormButton;
		private System.Windows.Forms.Button RefreshFontFormListButton;
		private System.Windows.Forms.Button ChangeDeviceButton;
		private System.Windows.Forms.MenuItem MenuItemSavePCLFormList;
		private System.Windows.Forms.MenuItem MenuItemSavePSFontList;

		/// <summary>
		/// Select Traces Level
		/// </summary>
		public static TraceSwitch TrcSwitch = new TraceSwitch("TraceLevelSwitch", "TeldaDor",  "Info");

		private System.Windows.Forms.MenuItem MenuItemMode;
		private System.Windows.Forms.MenuItem MenuItemAddDelete;
		private System.Windows.Forms.MenuItem MenuItemAddCollect;
		private System.Windows.Forms.MenuItem MenuItemDeleteCollect;
		private System.Windows.Forms.TabControl ModeTabControl;
		private System.Windows.Forms.TabPage AddDeleteTabPage;
		private System.Windows.Forms.TabPage AddCollectTabPage;
		private System.Windows.Forms.TabPage DeleteCollectTabPage;
		private System.Windows.Forms.GroupBox AddDeleteModeGroupBox;
		private System.Windows.Forms.GroupBox AddCollectModeGroupBox;
		private System.Windows.Forms.GroupBox DeleteCollectModeGroupBox;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button AddFontFormCollectButtobutton;
		private System.Windows.Forms.Button AddFontFormListButton;
		private System.Windows.Forms.Button EditAddFontFormListButton;
		private System.Windows.Forms.Button DeleteAddFontFormListButton;
		private System.Windows.Forms.Button ImportAddFontFormListButton;
		private System.Windows.Forms.Button ExportAddFontFormListButton;
		private System.Windows.Forms.Button SelectAllAddDeviceListButton;
		private System.Windows.Forms.Button ClearAllAddDeviceListButton;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.GroupBox groupBox4;
		private System.Windows.Forms.Button DeleteFontFormCollectButtobutton;
		private System.Windows.Forms.Button SelectAllDelDeviceListButton;
		private System.Windows.Forms.Button ClearAllDelDeviceListButton;
		private System.Windows.Forms.Button RetrieveDeviceButton;
		private System.Windows.Forms.ListView AddFontFormRegDeviceListView;
		private System.Windows.Forms.ListView DeleteFontFormListView;
		private System.Windows.Forms.ListView DeleteFontFormRegDeviceListView;
		private System.Windows.Forms.MenuItem MenuItemDevice;
		private System.Windows.Forms.MenuItem MenuItemRegDevice;
		private System.Windows.Forms.MenuItem MenuItemDefaultDevPswd;
		private System.Windows.Forms.Button ImportDelFontFormListButton;

		private System.ComponentModel.IContainer components;
		#endregion

		/// <summary>
		/// This is the shared model. It holds DevInfoList, DefaultInfo and the SDK clients
		/// cls_lSDKv2 and m3_ISDKv2. DevFontInfoList holds fonts of the connected device,
		/// DevFontInfoList2 the collective-add queue, and DevFontInfoList3 the collective-delete
		/// candidates. List-view Tag values are indexes into these ArrayLists, so a list must be
		/// rebuilt after its backing list changes.
		/// </summary>
		public static FdInfo fdInfo = new FdInfo();

		/// <summary>
		/// This is the sort state for FontFormListView, read by FontFormListViewItemComparer. A
		/// value of -1 means the next sort is descending. A click sets it to the clicked column, or
		/// back to -1 when the same column is clicked twice. Example: click column 3 and it becomes
		/// 3, so the sort is ascending; click 3 again and it becomes -1, so the sort is descending;
		/// click 3 a third time and it becomes 3 again, ascending.
		/// </summary>
		private static int FontListClickColumn = -1;

		/// <summary>
		/// Same toggle as FontListClickColumn, read by DeviceListViewItemComparer.
		/// </summary>
		private static int DeviceListClickColumn = -1;

		/// <summary>
		/// Per-list sort toggles for the two collective tabs, each read by its matching comparer
		/// and reset to -1 when that tab is initialised.
		/// </summary>
		private static int AddCollectivelyDeviceListClickColumn = -1;
		private static int AddCollectivelyFontListClickColumn = -1;
		private static int DeleteCollectivelyDeviceListClickColumn = -1;
		private static int DeleteCollectivelyFontListClickColumn = -1;

		/// <summary>
		/// Row cap for the collective-add queue. AddFontFormListButtonClick disables adding once
		/// the list view reaches 256 rows, and DeleteAddFontFormListButtonClick re-enables it below
		/// that.
		/// </summary>
		private static readonly int maxList = 256;

		/// <summary>
		/// bPlugInStart
		/// </summary>
		public static bool bPlugInStart = false;

		/// <summary>
		/// Chooses the load path in Main. When false, data is read from the bin file without a
		/// separate DefaultInfo step. When true, it is read from the registry key and DefaultInfo
		/// is loaded as well.
		/// </summary>
		public static bool bVer2or1 = false;

		/// <summary>
		/// Set in Main from WindowsPrincipal.IsInRole with the built-in Administrator role for the
		/// current Windows identity.
		/// </summary>
		public static bool bInRoleUser;

		/// <summary>
		/// Drives which tab page InitializeMainFrom shows, which Mode menu item is checked, and
		/// whether the title shows the device. It also decides whether a cancelled password dialog
		/// in DevConnect or DevLogin offers the abort-all question (only outside AddDelete).
		/// </summary>
		public static MainForm.StartupMode startupMode = MainForm.StartupMode.AddDelete;

		/// <summary>
		/// Read from the registry in Main and tested bitwise against the FDDBG_* constants.
		/// </summary>
		public static int DbgFlags = 0;

		/// <summary>
		/// The three values map one-to-one to the radio buttons of ChangeModeForm in Main and to
		/// the three tab pages.
		/// </summary>
		public enum StartupMode : int 
		{
			AddDelete           = 0,
			AddCollectively     = 1,
			DeleteCollectively  = 2
		}
		/// <summary>
		/// This value is cast straight from FontFormListComboBox.SelectedIndex. The member order
		/// must therefore match the five strings added to the combo box in
		/// InitializeAddDeleteModeTab.
		/// </summary>
		public enum SelectFontMode : int 
		{
			PCLFont = 0,
			PCLForm = 1,
			PSFont  = 2, 
			PSForm  = 3, 
			All     = 4
		}

		/// <summary>
		/// Selects what SaveAsList writes. The four font and form values filter DevFontInfoList;
		/// Log writes DevLogInfoList instead.
		/// </summary>
		public enum SelectSaveMode : int 
		{
			PCLFont = 0,
			PCLForm = 1,
			PSFont  = 2, 
			PSForm  = 3, 
			Log     = 4
		}
		/// <summary>
		/// Named states for list icons; ListViewImageList is loaded with two images, at keys 0 and
		/// 1.
		/// </summary>
		public enum SelectIconMode : int 
		{
			Success = 0,
			Error   = 1
		}
		/// <summary>
		/// Passed from the ItemCheck handlers. ItemCheck fires before an item's Checked state
		/// changes, so CheckedItems still holds the old set. On means the first item is being
		/// checked while none are yet; Off means the last checked item is being unchecked. Normal
		/// means the current Checked flags can be trusted.
		/// </summary>
		public enum CheckChange : int
		{
			Normal  = 0,
			On      = 1,
			Off     = 2
		}
        #region comparer classes
        /// <summary>
        /// Orders rows by the text of sub-item col using culture-sensitive String.Compare. Rows
        /// lacking that column compare equal. Any exception, for example a non-ListViewItem
        /// argument, is logged and treated as equal, so sorting never throws from here.
        /// </summary>
        class FontFormListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public FontFormListViewItemComparer() {
				col = 0;
			}
			public FontFormListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					// Both rows must have the column; otherwise they compare equal and keep no
					// defined order relative to each other.
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						// The direction comes from the static toggle at compare time. It is not
						// captured when the comparer is built, so all comparisons in one Sort call
						// see the same value.
						if(MainForm.FontListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
		/// <summary>
		/// Same comparison as FontFormListViewItemComparer, but the direction comes from
		/// DeviceListClickColumn.
		/// </summary>
		class DeviceListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public DeviceListViewItemComparer() {
				col = 0;
			}
			public DeviceListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						if(MainForm.DeviceListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
		/// <summary>
		/// Sorts the collective-add device list; direction from
		/// AddCollectivelyDeviceListClickColumn.
		/// </summary>
		class AddFontFormRegDeviceListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public AddFontFormRegDeviceListViewItemComparer() {
				col = 0;
			}
			public AddFontFormRegDeviceListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						if(MainForm.AddCollectivelyDeviceListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
		/// <summary>
		/// Sorts the collective-add font queue view; direction from
		/// AddCollectivelyFontListClickColumn.
		/// </summary>
		class AddFontFormListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public AddFontFormListViewItemComparer() {
				col = 0;
			}
			public AddFontFormListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						if(MainForm.AddCollectivelyFontListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
		/// <summary>
		/// Sorts the collective-delete device list; direction from
		/// DeleteCollectivelyDeviceListClickColumn.
		/// </summary>
		class DeleteFontFormRegDeviceListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public DeleteFontFormRegDeviceListViewItemComparer() {
				col = 0;
			}
			public DeleteFontFormRegDeviceListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						if(MainForm.DeleteCollectivelyDeviceListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
		/// <summary>
		/// Sorts the collective-delete font list; direction from
		/// DeleteCollectivelyFontListClickColumn.
		/// </summary>
		class DeleteFontFormListViewItemComparer : IComparer {
			// Specifies the column to be sorted
			private int col;

			public DeleteFontFormListViewItemComparer() {
				col = 0;
			}
			public DeleteFontFormListViewItemComparer(int column) {
				col = column;
			}
			public int Compare(object x, object y) {
				try {
					if ((col < ((ListViewItem)x).SubItems.Count) && (col < ((ListViewItem)y).SubItems.Count)) {
						if(MainForm.DeleteCollectivelyFontListClickColumn == - 1) {
							return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
						else {
							return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
						}
					}
					else {
						return 0;
					}
				}
				catch (Exception exp) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
					return 0;
				}
			}
		}
        #endregion
        private System.Windows.Forms.ListView AddFontFormListView;

        private System.Windows.Forms.Button ClearAllDelFontListButton;
        private System.Windows.Forms.Button SelectAllDelFontListButton;
        /// <summary>
        /// Collects per-device job errors during one collective add or delete. Both are reset just
        /// before the device loop, filled by errorJobToDeivceHandler through ErrorJobEvent, and
        /// shown in ErrorJobListForm after the loop when at least one error arrived.
        /// </summary>
        private bool isExistError;
        private FdErrorDetailsJobCollection errDetailList;

        #region "Methods"
		/// <summary>
		/// Constructor
		/// </summary>
		public MainForm(bool bNotPlugIn) {
			// Required for Windows Form
			InitializeComponent();

			try
			{
				// The menu radio checks must match startupMode before InitializeMainFrom runs. The
				// mode-change handlers test those Checked values to decide whether to switch.
				SetMenuItemSelectMode();
				// Fixed tab size with a one-pixel height keeps the tab strip from being usable.
				// The page is changed only by InitializeMainFrom, which replaces the TabPages
				// collection.
				ModeTabControl.SizeMode = TabSizeMode.Fixed;
				ModeTabControl.ItemSize = new Size(0,1);

				// Main passes false when command-line arguments were processed, so bPlugInStart is
				// true for an argument-driven start.
				bPlugInStart = !bNotPlugIn;

				// Exceptions from initialisation are logged and the form still opens with whatever
				// state was set.
				InitializeMainFrom();
			}
			catch( Exception ex )
			{
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Create Form
		/// <summary>
		/// Initialize Form
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			this.MainMenu = new System.Windows.Forms.MainMenu(this.components);
			this.MenuItemFile = new System.Windows.Forms.MenuItem();
			this.MenuItemSave = new System.Windows.Forms.MenuItem();
			this.MenuItemSavePCLFontList = new System.Windows.Forms.MenuItem();
			this.MenuItemSavePCLFormList = new System.Windows.Forms.MenuItem();
			this.MenuItemSavePSFontList = new System.Windows.Forms.MenuItem();
			this.MenuItemSavePSFormList = new System.Windows.Forms.MenuItem();
			this.MenuItemSeparateLine = new System.Windows.Forms.MenuItem();
			this.MenuItemExit = new System.Windows.Forms.MenuItem();
			this.MenuItemMode = new System.Windows.Forms.MenuItem();
			this.MenuItemAddDelete = new System.Windows.Forms.MenuItem();
			this.MenuItemAddCollect = new System.Windows.Forms.MenuItem();
			this.MenuItemDeleteCollect = new System.Windows.Forms.MenuItem();
			this.MenuItemDevice = new System.Windows.Forms.MenuItem();
			this.MenuItemRegDevice = new System.Windows.Forms.MenuItem();
			this.MenuItemDefaultDevPswd = new System.Windows.Forms.MenuItem();
			this.MenuItemHelp = new System.Windows.Forms.MenuItem();
			this.MenuItemFontDLHelp = new System.Windows.Forms.MenuItem();
			this.MenuItemAboutFontDL = new System.Windows.Forms.MenuItem();
			this.ListViewImageList = new System.Windows.Forms.ImageList(this.components);
			this.DeleteFontFormButton = new System.Windows.Forms.Button();
			this.AddFontFormButton = new System.Windows.Forms.Button();
			this.RefreshFontFormListButton = new System.Windows.Forms.Button();
			this.FontFormListComboBox = new System.Windows.Forms.ComboBox();
			this.FontFormListLabel = new System.Windows.Forms.Label();
			this.FontFormListView = new System.Windows.Forms.ListView();
			this.ChangeDeviceButton = new System.Windows.Forms.Button();
			this.DeviceNameTextBox = new System.Windows.Forms.TextBox();
			this.DeviceNameLabel = new System.Windows.Forms.Label();
			this.ModeTabControl = new System.Windows.Forms.TabControl();
			this.AddDeleteTabPage = new System.Windows.Forms.TabPage();
			this.AddDeleteModeGroupBox = new System.Windows.Forms.GroupBox();
			this.AddCollectTabPage = new System.Windows.Forms.TabPage();
			this.AddCollectModeGroupBox = new System.Windows.Forms.GroupBox();
			this.AddFontFormCollectButtobutton = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.ExportAddFontFormListButton = new System.Windows.Forms.Button();
			this.ImportAddFontFormListButton = new System.Windows.Forms.Button();
			this.DeleteAddFontFormListButton = new System.Windows.Forms.Button();
			this.EditAddFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListView = new System.Windows.Forms.ListView();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.ClearAllAddDeviceListButton = new System.Windows.Forms.Button();
			this.SelectAllAddDeviceListButton = new System.Windows.Forms.Button();
			this.AddFontFormRegDeviceListView = new System.Windows.Forms.ListView();
			this.DeleteCollectTabPage = new System.Windows.Forms.TabPage();
			this.DeleteCollectModeGroupBox = new System.Windows.Forms.GroupBox();
			this.DeleteFontFormCollectButtobutton = new System.Windows.Forms.Button();
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.ClearAllDelFontListButton = new System.Windows.Forms.Button();
			this.SelectAllDelFontListButton = new System.Windows.Forms.Button();
			this.ImportDelFontFormListButton = new System.Windows.Forms.Button();
			this.RetrieveDeviceButton = new System.Windows.Forms.Button();
			this.DeleteFontFormListView = new System.Windows.Forms.ListView();
			this.label2 = new System.Windows.Forms.Label();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.ClearAllDelDeviceListButton = new System.Windows.Forms.Button();
			this.SelectAllDelDeviceListButton = new System.Windows.Forms.Button();
			this.DeleteFontFormRegDeviceListView = new System.Windows.Forms.ListView();
			this.ModeTabControl.SuspendLayout();
			this.AddDeleteTabPage.SuspendLayout();
			this.AddDeleteModeGroupBox.SuspendLayout();
			this.AddCollectTabPage.SuspendLayout();
			this.AddCollectModeGroupBox.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.DeleteCollectTabPage.SuspendLayout();
			this.DeleteCollectModeGroupBox.SuspendLayout();
			this.groupBox4.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.SuspendLayout();
			// 
			// MainMenu
			// 
			this.MainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.MenuItemFile,
																					 this.MenuItemMode,
																					 this.MenuItemDevice,
																					 this.MenuItemHelp});
			// 
			// MenuItemFile
			// 
			this.MenuItemFile.Index = 0;
			this.MenuItemFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.MenuItemSave,
																						 this.MenuItemSeparateLine,
																						 this.MenuItemExit});
			resources.ApplyResources(this.MenuItemFile, "MenuItemFile");
			this.MenuItemFile.Click += new System.EventHandler(this.MenuItemFile_Click);
			// 
			// MenuItemSave
			// 
			this.MenuItemSave.Index = 0;
			this.MenuItemSave.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.MenuItemSavePCLFontList,
																						 this.MenuItemSavePCLFormList,
																						 this.MenuItemSavePSFontList,
																						 this.MenuItemSavePSFormList});
			resources.ApplyResources(this.MenuItemSave, "MenuItemSave");
			// 
			// MenuItemSavePCLFontList
			// 
			this.MenuItemSavePCLFontList.Index = 0;
			resources.ApplyResources(this.MenuItemSavePCLFontList, "MenuItemSavePCLFontList");
			this.MenuItemSavePCLFontList.Click += new System.EventHandler(this.MenuItemSavePCLFontListClick);
			// 
			// MenuItemSavePCLFormList
			// 
			this.MenuItemSavePCLFormList.Index = 1;
			resources.ApplyResources(this.MenuItemSavePCLFormList, "MenuItemSavePCLFormList");
			this.MenuItemSavePCLFormList.Click += new System.EventHandler(this.MenuItemSavePCLFormListClick);
			// 
			// MenuItemSavePSFontList
			// 
			this.MenuItemSavePSFontList.Index = 2;
			resources.ApplyResources(this.MenuItemSavePSFontList, "MenuItemSavePSFontList");
			this.MenuItemSavePSFontList.Click += new System.EventHandler(this.MenuItemSavePSFontListClick);
			// 
			// MenuItemSavePSFormList
			// 
			this.MenuItemSavePSFormList.Index = 3;
			resources.ApplyResources(this.MenuItemSavePSFormList, "MenuItemSavePSFormList");
			this.MenuItemSavePSFormList.Click += new System.EventHandler(this.MenuItemSavePSFormListClick);
			// 
			// MenuItemSeparateLine
			// 
			this.MenuItemSeparateLine.Index = 1;
			resources.ApplyResources(this.MenuItemSeparateLine, "MenuItemSeparateLine");
			// 
			// MenuItemExit
			// 
			this.MenuItemExit.Index = 2;
			resources.ApplyResources(this.MenuItemExit, "MenuItemExit");
			this.MenuItemExit.Click += new System.EventHandler(this.MenuItemExitClick);
			// 
			// MenuItemMode
			// 
			this.MenuItemMode.Index = 1;
			this.MenuItemMode.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.MenuItemAddDelete,
																						  this.MenuItemAddCollect,
																						  this.MenuItemDeleteCollect});
			resources.ApplyResources(this.MenuItemMode, "MenuItemMode");
			// 
			// MenuItemAddDelete
			// 
			this.MenuItemAddDelete.Index = 0;
			this.MenuItemAddDelete.RadioCheck = true;
			resources.ApplyResources(this.MenuItemAddDelete, "MenuItemAddDelete");
			this.MenuItemAddDelete.Click += new System.EventHandler(this.MenuItemAddDeleteClick);
			// 
			// MenuItemAddCollect
			// 
			this.MenuItemAddCollect.Index = 1;
			this.MenuItemAddCollect.RadioCheck = true;
			resources.ApplyResources(this.MenuItemAddCollect, "MenuItemAddCollect");
			this.MenuItemAddCollect.Click += new System.EventHandler(this.MenuItemAddCollectClick);
			// 
			// MenuItemDeleteCollect
			// 
			this.MenuItemDeleteCollect.Index = 2;
			this.MenuItemDeleteCollect.RadioCheck = true;
			resources.ApplyResources(this.MenuItemDeleteCollect, "MenuItemDeleteCollect");
			this.MenuItemDeleteCollect.Click += new System.EventHandler(this.MenuItemDeleteCollectClick);
			// 
			// MenuItemDevice
			// 
			this.MenuItemDevice.Index = 2;
			this.MenuItemDevice.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						   this.MenuItemRegDevice,
																						   this.MenuItemDefaultDevPswd});
			resources.ApplyResources(this.MenuItemDevice, "MenuItemDevice");
			// 
			// MenuItemRegDevice
			// 
			this.MenuItemRegDevice.Index = 0;
			resources.ApplyResources(this.MenuItemRegDevice, "MenuItemRegDevice");
			this.MenuItemRegDevice.Click += new System.EventHandler(this.MenuItemRegDeviceClick);
			// 
			// MenuItemDefaultDevPswd
			// 
			this.MenuItemDefaultDevPswd.Index = 1;
			resources.ApplyResources(this.MenuItemDefaultDevPswd, "MenuItemDefaultDevPswd");
			this.MenuItemDefaultDevPswd.Click += new System.EventHandler(this.MenuItemDefaultDevPswdClick);
			// 
			// MenuItemHelp
			// 
			this.MenuItemHelp.Index = 3;
			this.MenuItemHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.MenuItemFontDLHelp,
																						  this.MenuItemAboutFontDL});
			resources.ApplyResources(this.MenuItemHelp, "MenuItemHelp");
			// 
			// MenuItemFontDLHelp
			// 
			this.MenuItemFontDLHelp.Index = 0;
			resources.ApplyResources(this.MenuItemFontDLHelp, "MenuItemFontDLHelp");
			this.MenuItemFontDLHelp.Click += new System.EventHandler(this.MenuItemFontDLHelpClick);
			// 
			// MenuItemAboutFontDL
			// 
			this.MenuItemAboutFontDL.Index = 1;
			resources.ApplyResources(this.MenuItemAboutFontDL, "MenuItemAboutFontDL");
			this.MenuItemAboutFontDL.Click += new System.EventHandler(this.MenuItemAboutFontDLClick);
			// 
			// ListViewImageList
			// 
			this.ListViewImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ListViewImageList.ImageStream")));
			this.ListViewImageList.TransparentColor = System.Drawing.Color.Transparent;
			this.ListViewImageList.Images.SetKeyName(0, "");
			this.ListViewImageList.Images.SetKeyName(1, "");
			// 
			// DeleteFontFormButton
			// 
			resources.ApplyResources(this.DeleteFontFormButton, "DeleteFontFormButton");
			this.DeleteFontFormButton.Name = "DeleteFontFormButton";
			this.DeleteFontFormButton.Click += new System.EventHandler(this.DeleteFontFormButtonClick);
			// 
			// AddFontFormButton
			// 
			resources.ApplyResources(this.AddFontFormButton, "AddFontFormButton");
			this.AddFontFormButton.Name = "AddFontFormButton";
			this.AddFontFormButton.Click += new System.EventHandler(this.AddFontFormButtonClick);
			// 
			// RefreshFontFormListButton
			// 
			resources.ApplyResources(this.RefreshFontFormListButton, "RefreshFontFormListButton");
			this.RefreshFontFormListButton.Name = "RefreshFontFormListButton";
			this.RefreshFontFormListButton.Click += new System.EventHandler(this.RefreshFontFormListButtonClick);
			// 
			// FontFormListComboBox
			// 
			resources.ApplyResources(this.FontFormListComboBox, "FontFormListComboBox");
			this.FontFormListComboBox.Name = "FontFormListComboBox";
			this.FontFormListComboBox.SelectionChangeCommitted += new System.EventHandler(this.FontFormListComboBoxSelectionChangeCommitted);
			// 
			// FontFormListLabel
			// 
			this.FontFormListLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.FontFormListLabel, "FontFormListLabel");
			this.FontFormListLabel.Name = "FontFormListLabel";
			// 
			// FontFormListView
			// 
			resources.ApplyResources(this.FontFormListView, "FontFormListView");
			this.FontFormListView.FullRowSelect = true;
			this.FontFormListView.GridLines = true;
			this.FontFormListView.HideSelection = false;
			this.FontFormListView.MultiSelect = false;
			this.FontFormListView.Name = "FontFormListView";
			this.FontFormListView.UseCompatibleStateImageBehavior = false;
			this.FontFormListView.View = System.Windows.Forms.View.Details;
			this.FontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.FontFormListViewColumnClick);
			// 
			// ChangeDeviceButton
			// 
			resources.ApplyResources(this.ChangeDeviceButton, "ChangeDeviceButton");
			this.ChangeDeviceButton.Name = "ChangeDeviceButton";
			this.ChangeDeviceButton.Click += new System.EventHandler(this.ChangeDeviceButtonClick);
			// 
			// DeviceNameTextBox
			// 
			resources.ApplyResources(this.DeviceNameTextBox, "DeviceNameTextBox");
			this.DeviceNameTextBox.Name = "DeviceNameTextBox";
			this.DeviceNameTextBox.ReadOnly = true;
			this.DeviceNameTextBox.TabStop = false;
			this.DeviceNameTextBox.TextChanged += new System.EventHandler(this.DeviceNameTextBox_TextChanged);
			// 
			// DeviceNameLabel
			// 
			resources.ApplyResources(this.DeviceNameLabel, "DeviceNameLabel");
			this.DeviceNameLabel.Name = "DeviceNameLabel";
			// 
			// ModeTabControl
			// 
			resources.ApplyResources(this.ModeTabControl, "ModeTabControl");
			this.ModeTabControl.Controls.Add(this.AddDeleteTabPage);
			this.ModeTabControl.Controls.Add(this.AddCollectTabPage);
			this.ModeTabControl.Controls.Add(this.DeleteCollectTabPage);
			this.ModeTabControl.Name = "ModeTabControl";
			this.ModeTabControl.SelectedIndex = 0;
			this.ModeTabControl.SizeMode = System.Windows.Forms.TabSizeMode.Fixed;
			this.ModeTabControl.TabStop = false;
			// 
			// AddDeleteTabPage
			// 
			this.AddDeleteTabPage.Controls.Add(this.AddDeleteModeGroupBox);
			resources.ApplyResources(this.AddDeleteTabPage, "AddDeleteTabPage");
			this.AddDeleteTabPage.Name = "AddDeleteTabPage";
			// 
			// AddDeleteModeGroupBox
			// 
			resources.ApplyResources(this.AddDeleteModeGroupBox, "AddDeleteModeGroupBox");
			this.AddDeleteModeGroupBox.Controls.Add(this.DeviceNameLabel);
			this.AddDeleteModeGroupBox.Controls.Add(this.DeviceNameTextBox);
			this.AddDeleteModeGroupBox.Controls.Add(this.ChangeDeviceButton);
			this.AddDeleteModeGroupBox.Controls.Add(this.FontFormListLabel);
			this.AddDeleteModeGroupBox.Controls.Add(this.FontFormListComboBox);
			this.AddDeleteModeGroupBox.Controls.Add(this.FontFormListView);
			this.AddDeleteModeGroupBox.Controls.Add(this.AddFontFormButton);
			this.AddDeleteModeGroupBox.Controls.Add(this.DeleteFontFormButton);
			this.AddDeleteModeGroupBox.Controls.Add(this.RefreshFontFormListButton);
			this.AddDeleteModeGroupBox.Name = "AddDeleteModeGroupBox";
			this.AddDeleteModeGroupBox.TabStop = false;
			this.AddDeleteModeGroupBox.Enter += new System.EventHandler(this.AddDeleteModeGroupBox_Enter);
			// 
			// AddCollectTabPage
			// 
			this.AddCollectTabPage.Controls.Add(this.AddCollectModeGroupBox);
			resources.ApplyResources(this.AddCollectTabPage, "AddCollectTabPage");
			this.AddCollectTabPage.Name = "AddCollectTabPage";
			// 
			// AddCollectModeGroupBox
			// 
			resources.ApplyResources(this.AddCollectModeGroupBox, "AddCollectModeGroupBox");
			this.AddCollectModeGroupBox.Controls.Add(this.AddFontFormCollectButtobutton);
			this.AddCollectModeGroupBox.Controls.Add(this.label1);
			this.AddCollectModeGroupBox.Controls.Add(this.groupBox2);
			this.AddCollectModeGroupBox.Controls.Add(this.groupBox1);
			this.AddCollectModeGroupBox.Name = "AddCollectModeGroupBox";
			this.AddCollectModeGroupBox.TabStop = false;
			// 
			// AddFontFormCollectButtobutton
			// 
			resources.ApplyResources(this.AddFontFormCollectButtobutton, "AddFontFormCollectButtobutton");
			this.AddFontFormCollectButtobutton.Name = "AddFontFormCollectButtobutton";
			this.AddFontFormCollectButtobutton.Click += new System.EventHandler(this.AddFontFormCollectButtonClick);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// groupBox2
			// 
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Controls.Add(this.ExportAddFontFormListButton);
			this.groupBox2.Controls.Add(this.ImportAddFontFormListButton);
			this.groupBox2.Controls.Add(this.DeleteAddFontFormListButton);
			this.groupBox2.Controls.Add(this.EditAddFontFormListButton);
			this.groupBox2.Controls.Add(this.AddFontFormListButton);
			this.groupBox2.Controls.Add(this.AddFontFormListView);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			// 
			// ExportAddFontFormListButton
			// 
			resources.ApplyResources(this.ExportAddFontFormListButton, "ExportAddFontFormListButton");
			this.ExportAddFontFormListButton.Name = "ExportAddFontFormListButton";
			this.ExportAddFontFormListButton.Click += new System.EventHandler(this.ExportAddFontFormListButtonClick);
			// 
			// ImportAddFontFormListButton
			// 
			resources.ApplyResources(this.ImportAddFontFormListButton, "ImportAddFontFormListButton");
			this.ImportAddFontFormListButton.Name = "ImportAddFontFormListButton";
			this.ImportAddFontFormListButton.Click += new System.EventHandler(this.ImportAddFontFormListButtonClick);
			// 
			// DeleteAddFontFormListButton
			// 
			resources.ApplyResources(this.DeleteAddFontFormListButton, "DeleteAddFontFormListButton");
			this.DeleteAddFontFormListButton.Name = "DeleteAddFontFormListButton";
			this.DeleteAddFontFormListButton.Click += new System.EventHandler(this.DeleteAddFontFormListButtonClick);
			// 
			// EditAddFontFormListButton
			// 
			resources.ApplyResources(this.EditAddFontFormListButton, "EditAddFontFormListButton");
			this.EditAddFontFormListButton.Name = "EditAddFontFormListButton";
			this.EditAddFontFormListButton.Click += new System.EventHandler(this.EditAddFontFormListButtonClick);
			// 
			// AddFontFormListButton
			// 
			resources.ApplyResources(this.AddFontFormListButton, "AddFontFormListButton");
			this.AddFontFormListButton.Name = "AddFontFormListButton";
			this.AddFontFormListButton.Click += new System.EventHandler(this.AddFontFormListButtonClick);
			// 
			// AddFontFormListView
			// 
			resources.ApplyResources(this.AddFontFormListView, "AddFontFormListView");
			this.AddFontFormListView.FullRowSelect = true;
			this.AddFontFormListView.GridLines = true;
			this.AddFontFormListView.HideSelection = false;
			this.AddFontFormListView.MultiSelect = false;
			this.AddFontFormListView.Name = "AddFontFormListView";
			this.AddFontFormListView.UseCompatibleStateImageBehavior = false;
			this.AddFontFormListView.View = System.Windows.Forms.View.Details;
			this.AddFontFormListView.SelectedIndexChanged += new System.EventHandler(this.AddFontFormListViewSelectedInedexChanged);
			this.AddFontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.AddFontFormListViewColumnClick);
			// 
			// groupBox1
			// 
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Controls.Add(this.ClearAllAddDeviceListButton);
			this.groupBox1.Controls.Add(this.SelectAllAddDeviceListButton);
			this.groupBox1.Controls.Add(this.AddFontFormRegDeviceListView);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// ClearAllAddDeviceListButton
			// 
			resources.ApplyResources(this.ClearAllAddDeviceListButton, "ClearAllAddDeviceListButton");
			this.ClearAllAddDeviceListButton.Name = "ClearAllAddDeviceListButton";
			this.ClearAllAddDeviceListButton.Click += new System.EventHandler(this.ClearAllAddDeviceListButtonClick);
			// 
			// SelectAllAddDeviceListButton
			// 
			resources.ApplyResources(this.SelectAllAddDeviceListButton, "SelectAllAddDeviceListButton");
			this.SelectAllAddDeviceListButton.Name = "SelectAllAddDeviceListButton";
			this.SelectAllAddDeviceListButton.Click += new System.EventHandler(this.SelectAllAddDeviceListButtonClick);
			// 
			// AddFontFormRegDeviceListView
			// 
			resources.ApplyResources(this.AddFontFormRegDeviceListView, "AddFontFormRegDeviceListView");
			this.AddFontFormRegDeviceListView.CheckBoxes = true;
			this.AddFontFormRegDeviceListView.FullRowSelect = true;
			this.AddFontFormRegDeviceListView.GridLines = true;
			this.AddFontFormRegDeviceListView.Name = "AddFontFormRegDeviceListView";
			this.AddFontFormRegDeviceListView.UseCompatibleStateImageBehavior = false;
			this.AddFontFormRegDeviceListView.View = System.Windows.Forms.View.Details;
			this.AddFontFormRegDeviceListView.Enter += new System.EventHandler(this.AddFontFormRegDeviceListView_Enter);
			this.AddFontFormRegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.AddFontFormRegDeviceListViewSelectedIndexChanged);
			this.AddFontFormRegDeviceListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.AddFontFormRegDeviceListView_ItemCheck);
			this.AddFontFormRegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.AddFontFormRegDeviceListViewColumnClick);
			// 
			// DeleteCollectTabPage
			// 
			this.DeleteCollectTabPage.Controls.Add(this.DeleteCollectModeGroupBox);
			resources.ApplyResources(this.DeleteCollectTabPage, "DeleteCollectTabPage");
			this.DeleteCollectTabPage.Name = "DeleteCollectTabPage";
			this.DeleteCollectTabPage.Click += new System.EventHandler(this.DeleteCollectTabPage_Click);
			// 
			// DeleteCollectModeGroupBox
			// 
			resources.ApplyResources(this.DeleteCollectModeGroupBox, "DeleteCollectModeGroupBox");
			this.DeleteCollectModeGroupBox.Controls.Add(this.DeleteFontFormCollectButtobutton);
			this.DeleteCollectModeGroupBox.Controls.Add(this.groupBox4);
			this.DeleteCollectModeGroupBox.Controls.Add(this.label2);
			this.DeleteCollectModeGroupBox.Controls.Add(this.groupBox3);
			this.DeleteCollectModeGroupBox.Name = "DeleteCollectModeGroupBox";
			this.DeleteCollectModeGroupBox.TabStop = false;
			this.DeleteCollectModeGroupBox.Enter += new System.EventHandler(this.DeleteCollectModeGroupBox_Enter);
			// 
			// DeleteFontFormCollectButtobutton
			// 
			resources.ApplyResources(this.DeleteFontFormCollectButtobutton, "DeleteFontFormCollectButtobutton");
			this.DeleteFontFormCollectButtobutton.Name = "DeleteFontFormCollectButtobutton";
			this.DeleteFontFormCollectButtobutton.Click += new System.EventHandler(this.DeleteFontFormCollectButtobuttonClick);
			// 
			// groupBox4
			// 
			resources.ApplyResources(this.groupBox4, "groupBox4");
			this.groupBox4.Controls.Add(this.ClearAllDelFontListButton);
			this.groupBox4.Controls.Add(this.SelectAllDelFontListButton);
			this.groupBox4.Controls.Add(this.ImportDelFontFormListButton);
			this.groupBox4.Controls.Add(this.RetrieveDeviceButton);
			this.groupBox4.Controls.Add(this.DeleteFontFormListView);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.TabStop = false;
			// 
			// ClearAllDelFontListButton
			// 
			resources.ApplyResources(this.ClearAllDelFontListButton, "ClearAllDelFontListButton");
			this.ClearAllDelFontListButton.Name = "ClearAllDelFontListButton";
			this.ClearAllDelFontListButton.Click += new System.EventHandler(this.ClearAllDelFontListButton_Click);
			// 
			// SelectAllDelFontListButton
			// 
			resources.ApplyResources(this.SelectAllDelFontListButton, "SelectAllDelFontListButton");
			this.SelectAllDelFontListButton.Name = "SelectAllDelFontListButton";
			this.SelectAllDelFontListButton.Click += new System.EventHandler(this.SelectAllDelFontListButton_Click);
			// 
			// ImportDelFontFormListButton
			// 
			resources.ApplyResources(this.ImportDelFontFormListButton, "ImportDelFontFormListButton");
			this.ImportDelFontFormListButton.Name = "ImportDelFontFormListButton";
			this.ImportDelFontFormListButton.Click += new System.EventHandler(this.ImportDelFontFormListButtonClick);
			// 
			// RetrieveDeviceButton
			// 
			resources.ApplyResources(this.RetrieveDeviceButton, "RetrieveDeviceButton");
			this.RetrieveDeviceButton.Name = "RetrieveDeviceButton";
			this.RetrieveDeviceButton.Click += new System.EventHandler(this.RetrieveDeviceButtonClick);
			// 
			// DeleteFontFormListView
			// 
			resources.ApplyResources(this.DeleteFontFormListView, "DeleteFontFormListView");
			this.DeleteFontFormListView.CheckBoxes = true;
			this.DeleteFontFormListView.FullRowSelect = true;
			this.DeleteFontFormListView.GridLines = true;
			this.DeleteFontFormListView.MultiSelect = false;
			this.DeleteFontFormListView.Name = "DeleteFontFormListView";
			this.DeleteFontFormListView.UseCompatibleStateImageBehavior = false;
			this.DeleteFontFormListView.View = System.Windows.Forms.View.Details;
			this.DeleteFontFormListView.Enter += new System.EventHandler(this.DeleteFontFormListView_Enter);
			this.DeleteFontFormListView.SelectedIndexChanged += new System.EventHandler(this.DeleteFontFormListViewSelectedIndexChnaged);
			this.DeleteFontFormListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.DeleteFontFormListView_ItemCheck);
			this.DeleteFontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.DeleteFontFormListViewColumnClick);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// groupBox3
			// 
			resources.ApplyResources(this.groupBox3, "groupBox3");
			this.groupBox3.Controls.Add(this.ClearAllDelDeviceListButton);
			this.groupBox3.Controls.Add(this.SelectAllDelDeviceListButton);
			this.groupBox3.Controls.Add(this.DeleteFontFormRegDeviceListView);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.TabStop = false;
			// 
			// ClearAllDelDeviceListButton
			// 
			resources.ApplyResources(this.ClearAllDelDeviceListButton, "ClearAllDelDeviceListButton");
			this.ClearAllDelDeviceListButton.Name = "ClearAllDelDeviceListButton";
			this.ClearAllDelDeviceListButton.Click += new System.EventHandler(this.ClearAllDelDeviceListButtonClick);
			// 
			// SelectAllDelDeviceListButton
			// 
			resources.ApplyResources(this.SelectAllDelDeviceListButton, "SelectAllDelDeviceListButton");
			this.SelectAllDelDeviceListButton.Name = "SelectAllDelDeviceListButton";
			this.SelectAllDelDeviceListButton.Click += new System.EventHandler(this.SelectAllDelDeviceListButtonClick);
			// 
			// DeleteFontFormRegDeviceListView
			// 
			resources.ApplyResources(this.DeleteFontFormRegDeviceListView, "DeleteFontFormRegDeviceListView");
			this.DeleteFontFormRegDeviceListView.CheckBoxes = true;
			this.DeleteFontFormRegDeviceListView.FullRowSelect = true;
			this.DeleteFontFormRegDeviceListView.GridLines = true;
			this.DeleteFontFormRegDeviceListView.Name = "DeleteFontFormRegDeviceListView";
			this.DeleteFontFormRegDeviceListView.UseCompatibleStateImageBehavior = false;
			this.DeleteFontFormRegDeviceListView.View = System.Windows.Forms.View.Details;
			this.DeleteFontFormRegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.DeleteFontFormRegDeviceListViewSelectedIndexChanged);
			this.DeleteFontFormRegDeviceListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.DeleteFontFormRegDeviceListView_ItemCheck);
			this.DeleteFontFormRegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.DeleteFontFormRegDeviceListViewColumnClick);
			this.DeleteFontFormRegDeviceListView.Leave += new System.EventHandler(this.DeleteFontFormRegDeviceListView_Leave);
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ModeTabControl);
			this.KeyPreview = true;
			this.Menu = this.MainMenu;
			this.Name = "MainForm";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.MainFormClosing);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MainFormKeyDown);
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.ModeTabControl.ResumeLayout(false);
			this.AddDeleteTabPage.ResumeLayout(false);
			this.AddDeleteModeGroupBox.ResumeLayout(false);
			this.AddDeleteModeGroupBox.PerformLayout();
			this.AddCollectTabPage.ResumeLayout(false);
			this.AddCollectModeGroupBox.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.DeleteCollectTabPage.ResumeLayout(false);
			this.DeleteCollectModeGroupBox.ResumeLayout(false);
			this.groupBox4.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region "Main Method"
		/// <summary>
		/// Program entry: resolves the UI culture, enforces one running copy, picks the startup
		/// mode, initialises the SDK and loads saved devices. With a device given on the command
		/// line, it connects, logs in and fetches fonts before the form opens. Any exception
		/// escaping the steps is logged and the process ends without showing the form.
		/// </summary>
		[STAThread]
		private static void Main(string[] args) {
			try {
				// True for an interactive start. It is cleared when arguments are processed, which
				// skips the mode dialog, and it is passed to the MainForm constructor.
				bool bFdDLstart = true;
				
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Starting program ..." );
				// startTime anchors the elapsed-time traces written at later stages of startup.
				int startTime = System.Environment.TickCount;
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "\n[MainForm.Main] Time : " + (System.Environment.TickCount-startTime));

				FdDevInfo fdDevInfo = new FdDevInfo();

				// The registry display language is the default; a parsed argument can replace it
				// before CheckCultureUI validates it.
				string CultureUI = FdRegIO.GetDisplayLang();
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Registry CultureUI = " + CultureUI );

				DbgFlags = FdRegIO.GetDbgFlags() ;
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] DbgFlags = " + DbgFlags );

				// User Access Controll
				System.Security.Principal.WindowsIdentity  WI = System.Security.Principal.WindowsIdentity.GetCurrent();
				System.Security.Principal.WindowsPrincipal WP = new System.Security.Principal.WindowsPrincipal(WI);
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] WindowsBuiltInRole User = " + Convert.ToString(System.Security.Principal.WindowsBuiltInRole.User));
				// The result depends on the current token; under UAC a non-elevated administrator
				// may not test as in the role.
				bInRoleUser = WP.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator);

				/// Check Argument count
				if ((MainForm.DbgFlags & FDDBG_IGNORE_ARG) == 0 && 0 < args.Length) {
					/// Argument start
					bFdDLstart = false;

					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Paser Command Argment ..." );

					// The data-access number arrives as decimal text. Convert.ToInt32 with base 10
					// returns 0 for null and throws on non-numeric text, which the outer catch
					// turns into an exit. Zero means no password was supplied.
					int adminPassword = 0;
					FdArgParser fdArgsParse = new FdArgParser();
					// When Parse fails, fdDevInfo keeps null address fields, so the later
					// command-line device branch is skipped and a normal start follows.
					if (fdArgsParse.Parse(args) == true) {
						// Exactly one of IpAddress or DnsName is filled, depending on whether the
						// argument parses as an IP address.
						if (FdArgParser.IsIpAddress(fdArgsParse.IpAddressOrDNS) == true) {
							fdDevInfo.IpAddress = fdArgsParse.IpAddressOrDNS;
						} else {
							fdDevInfo.DnsName = fdArgsParse.IpAddressOrDNS;
						}
						fdDevInfo.RegDevName = fdArgsParse.RegDevName;
						fdDevInfo.MacAddress = fdArgsParse.MacAddress;
						CultureUI = fdArgsParse.CultureUI;
						adminPassword = Convert.ToInt32(fdArgsParse.DataAccessNumber, 10);
						// Only a nonzero number is turned into an admin password, so a 0 argument
						// leaves AdminPassword unset and DevLogin falls back to defaults or
						// prompts.
						if (0 != adminPassword) {
							FdEncriptPassword epass = new FdEncriptPassword();
							fdDevInfo.AdminPassword = epass.GetAdminPassword(adminPassword);
						}
					}

					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-IpAddress : " + fdDevInfo.IpAddress );
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-DnsName : " + fdDevInfo.DnsName );
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-RegDevName : " + fdDevInfo.RegDevName );
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-MacAddress : " + fdDevInfo.MacAddress );
					// Secrets are masked in the trace: a nonzero number or non-empty password logs
					// only asterisks.
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-DataAccessNumber : " + ((0 != adminPassword) ? "********" : "0") );
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-CultureUI : " + CultureUI );
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Args-AdminPassword : " + (string.IsNullOrEmpty(fdDevInfo.AdminPassword) ? "" : "********") );
				}

				// Normalises the culture name; any unsupported value falls back to the registry
				// language.
				CheckCultureUI(ref CultureUI);
				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] CultureUI = " + CultureUI );

				// The UI culture is set before FdResource.Initialize and before any form is built,
				// so the strings and dialogs that follow run under it.
				System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(CultureUI);
				FdResource.Initialize();

				// check exist other process
				if(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess().ProcessName).Length > 1)
				{
					// GetProcessesByName counts processes with this executable name, including
					// this one, so more than one means another copy is running. Application.Exit
					// before Application.Run has no loop to stop; the return ends Main.
					MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg17"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					Application.Exit();
					return;
				}

				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "\n[MainForm.Main] Time : " + (System.Environment.TickCount-startTime));

				// The mode dialog appears only on an interactive start. An argument start keeps
				// the default AddDelete mode. Any result other than OK ends the program.
				if (bFdDLstart) {
					ChangeModeForm changeModeForm = new ChangeModeForm();
					if (changeModeForm.ShowDialog() != DialogResult.OK) {
						Application.Exit();
						return;
					}
					if (changeModeForm.AddDeleteRadioButton.Checked) {
						startupMode = MainForm.StartupMode.AddDelete;
					} else if (changeModeForm.AddCollectivelyRadioButton.Checked) {
						startupMode = MainForm.StartupMode.AddCollectively;
					} else {
						startupMode = MainForm.StartupMode.DeleteCollectively;
					}
				}

				// The wait form is shown modelessly while SDK Initialize blocks. Update forces it
				// to paint because no message loop is running yet.
				OpenAPISDKIFForm waitForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.InitLocaleData);
				waitForm.Show();
				waitForm.Update();

				// Initialize OpenApi SDK
                fdInfo.cls_lSDKv2.Initialize();
				waitForm.Close();

				System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "\n[MainForm.Main] Time : " + (System.Environment.TickCount-startTime));

				// Fills DevInfoList and DevSrchInfoList (and, on the registry path, DefaultInfo)
				// from persisted data; see bVer2or1.
				if (!bVer2or1) {
					fdInfo.BinData.GetFdDataToBinFile();		/// read DevInfoList, DefaultInfo ,DevSrchInfoList TmpRegDevList from File
					fdInfo.BinDataToDevInfoList();
					fdInfo.BinDataToDevSrchInfo();
				} else {
					fdInfo.BinData.GetBinRegistryKeyToFdData();	/// read DevInfoList, DefaultInfo ,DevSrchInfoList TmpRegDevList from Registry
					fdInfo.BinDataToDevInfoList2();
					fdInfo.BinDataToDevSrchInfo();
					fdInfo.BinDataToDefaultInfo();
				}

				// Command-line device branch: entered when the argument gave an address or DNS
				// name.
				if ((fdDevInfo.IpAddress != null) || (fdDevInfo.DnsName != null)) {
					// Check, Update DevInfoList(RegDevName, IpAddress or DNS-Name)
					bool bReguDev = false;
					// Looks for an already registered device with the same IP or DNS name. The !=
					// null checks keep two missing values from counting as a match.
					for (int i=0; i<fdInfo.DevInfoList.Count; i++) {
						FdDevInfo regDevInfo = (FdDevInfo)fdInfo.DevInfoList[i];
						if (((regDevInfo.IpAddress == fdDevInfo.IpAddress) && (regDevInfo.IpAddress != null)) 
							|| ((regDevInfo.DnsName == fdDevInfo.DnsName) && (regDevInfo.DnsName != null))) {
							bReguDev = true;
							break;
						}
					}
					// For an unknown device the registration dialog receives CopyTo copies of the
					// list, so edits made there don't touch fdInfo.DevInfoList directly. On OK,
					// bit 1u is set on the argument device; DevConnect and DevLogin read that bit
					// as bSave to preset the save option in their password dialogs.
					if (!bReguDev) {

						// Add to TmpRegDevList
						ArrayList copyDevInfoList = new ArrayList();
						foreach (FdDevInfo fddevInfo in fdInfo.DevInfoList) {
							copyDevInfoList.Add(fddevInfo.CopyTo());
						}
						RegDeviceSettingForm2 regDeviceSettingForm = new RegDeviceSettingForm2( fdDevInfo, fdInfo, copyDevInfoList, false);
						// Only the outcome of the dialog is used here; the argument device itself
						// is what gets appended below.
						if (regDeviceSettingForm.ShowDialog() == DialogResult.OK) {
							System.Diagnostics.Trace.WriteLineIf(
								TrcSwitch.TraceInfo,
								string.Format( "[RegDeviceForm.AddRegListButtonClick] Add to list. (RegDevName : {0}, IpAddress : {1}, DnsName : {2})",
								regDeviceSettingForm.fdDevInfo.RegDevName,
								regDeviceSettingForm.fdDevInfo.IpAddress,
								regDeviceSettingForm.fdDevInfo.DnsName )
								);

							// Add Update Flags
							fdDevInfo.Attribute |= 1u;
						}
					}

					// Add Temporary RegDevInfo to DevInfoList
					fdDevInfo.Attribute |= 2u;
					// The argument device is appended with bit 2u, even when a matching registered
					// entry was found above.
					fdInfo.DevInfoList.Add(fdDevInfo);

					// URL Launch Connection.....
					OpenAPISDKIFForm waitForm1 = new OpenAPISDKIFForm(fdInfo,FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					waitForm1.Show();
					waitForm1.Update();

					// Connect first; on failure the NxtChk path resets the device's Attribute and
					// opens the main form anyway.
					bool bAllFlg = false;
					if (!DevConnect(fdInfo.cls_lSDKv2,fdDevInfo,false,ref bAllFlg)) {
						waitForm1.Close();
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						goto NxtChk;
					}
					
					// Bit 512 records that this device has connected. Later DevConnect calls then
					// skip the empty-password shortcut and try the saved credentials.
					fdDevInfo.Attribute |= FDDBG_SDK_SDK_SEARCH_DUMMY;

					bAllFlg = false;
					// Admin login; on failure the open SDK connection is closed before falling
					// through to NxtChk.
					if (!DevLogin(fdInfo.cls_lSDKv2,fdDevInfo,false,ref bAllFlg)) {
						FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
						waitForm1.Close();
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						goto NxtChk;
					}

					// Bit 1024 does the same for DevLogin's empty-password shortcut.
					fdDevInfo.Attribute |= FDDBG_SDK_SDK_CONNECT_DUMMY;
					waitForm1.Close();

					DialogResult result = DialogResult.None;

					// If another SDK worker thread is still alive, no new job starts and the
					// attempt counts as a cancel.
					if (OpenAPISDKIFForm.IsThreadAlive() == true) {
						result = DialogResult.Cancel;
					} else {
						OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm( fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetFonts );
						result = openAPISDKIFForm.ShowDialog();
						openAPISDKIFForm.Dispose();
					}

					// Cancel or busy: log out and disconnect using the client that matches the
					// device type, report, and open the form without a device.
					if (result == DialogResult.Cancel) {
						if (fdDevInfo.IsProductModeMirage3rd()) {
							FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
							FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
						} else {
							FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
							FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
						}
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						goto NxtChk;
					} else {
						// Success logs out but leaves the connection open; MainFormClosing
						// disconnects it later. The device list is then cleaned with
						// ClearRegDevInfoDEL, saved through BinData, and the device is marked with
						// bit 128u.
						if (fdDevInfo.IsProductModeMirage3rd()) {
							FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
						} else {
							FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
						}

						fdInfo.ClearRegDevInfoDEL();
						fdInfo.DevInfoListToBinData();
						fdInfo.BinData.SetFdDataToBinRegistryKey();
						fdDevInfo.Attribute |= 128u;

					}
				} else {
					System.Diagnostics.Trace.WriteLineIf( TrcSwitch.TraceInfo, "[MainForm.Main] Start normal mode ..." );
				}
				// Guarantees DevSrchInfoList is non-null and has at least one default entry before
				// the form starts.
				if (fdInfo.DevSrchInfoList == null) {
					fdInfo.DevSrchInfoList = new ArrayList();
				}

				if (fdInfo.DevSrchInfoList.Count == 0) {
					fdInfo.DevSrchInfoList.Add( new FdDevSrchInfo() );
				}

				/// Start FontDL
				Application.Run(new MainForm(bFdDLstart));
				// Normal end of Main once the message loop exits; the code below runs only when
				// reached through goto NxtChk.
				return;
// Failure landing point: the argument device's Attribute is cleared to 0, dropping the 1u, 2u,
// 512, 1024 and 128u marks, before the form opens.
NxtChk:
				fdDevInfo.Attribute = 0;
				Application.Run(new MainForm(bFdDLstart));
			} catch (Exception exp) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, exp.ToString());
			}
		}

		/// <summary>
		/// Opens the SDK connection for one device, retrying through a credentials dialog. Returns
		/// true only on ERROR_NONE. An ERROR_PASSWORD result shows OpenAPIPasswordForm and loops
		/// with the new values; cancelling it returns false. Outside AddDelete, cancel also asks
		/// whether to go on, and any answer but Yes sets bAllflg, which ConfirmDevice maps to -1 to
		/// stop a whole batch. Any other error, or an exception, returns false without retry.
		/// </summary>
		public static bool DevConnect( DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3  cls_lSDKv2, FdDevInfo fdDevInfo, bool bTestflg, ref bool bAllflg )
		{
			try 
			{
				bool bRes = false;
				eFdSDKIFError eError = eFdSDKIFError.ERROR_OTHER;

				// With an unknown model the model id is looked up first, because
				// IsProductModeMirage3rd below decides which SDK client and connect call are used.
				if (fdDevInfo.IsProductModeUnkown()) {
					fdDevInfo.ModelId = FdSDKIF.GetModel( fdInfo.cls_lSDKv2, fdDevInfo, null );
				}

				// The device's own login name and password come first. The default settings fill
				// only empty fields, and only when defaults are on and the device has no saved
				// password.
				String userName = fdDevInfo.OpenApiLoginName;
				String passWord = fdDevInfo.OpenApiPassword;

				// Priority of Default Connection Settings
				if (fdInfo.DefaultInfo.DefaultOnOff && !fdDevInfo.SaveOpenApiPwd) {
					if ((userName == null) || (userName == "")) {
						userName = fdInfo.DefaultInfo.OpenApiLoginName;
					}
					if ((passWord == null) || (passWord == "")) {
						passWord = fdInfo.DefaultInfo.OpenApiPassword;
					}
				}
				
    			// Stays true until the user has answered the password dialog once. After that the
    			// empty-password shortcut is skipped, so the next pass really tries what was
    			// typed, even an empty password.
    			bool bSavePwd = true;
				while ( eError != eFdSDKIFError.ERROR_NONE ) {

					// Empty-password shortcut: jumps straight to the password prompt without a
					// network attempt. It applies when nothing is saved for the device, bit 512 is
					// clear, the defaults give no saved password, and this is not a test call.
					// Example: a newly added device with defaults off and no password gives
					// ERROR_PASSWORD immediately and opens the dialog.
					if ((passWord == null) || (passWord == "")) {
						if (((fdDevInfo.SaveOpenApiPwd == false) 
							&& ((fdDevInfo.Attribute & FDDBG_SDK_SDK_SEARCH_DUMMY) == 0))) {
							if (bSavePwd) {
								if (fdInfo.DefaultInfo.DefaultOnOff == false 
									|| (fdInfo.DefaultInfo.DefaultOnOff 
									&& !fdInfo.DefaultInfo.SaveOpenApiPwd)) {
									if (false == bTestflg) {
										eError = eFdSDKIFError.ERROR_PASSWORD;
										goto chkresult;
									}
								}
							}
						}
					}

					OpenAPISDKIFForm waitForm;

					// bTestflg picks the OpenAPISDKIFForm constructor: the shared fdInfo for
					// normal use, or the single device for a test connection.
					if (false == bTestflg) {
						waitForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					} else {
						waitForm = new OpenAPISDKIFForm(fdDevInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					}
					waitForm.Show();
					waitForm.Update();

					// The connect target prefers the IP address, then the DNS name, else an empty
					// string.
					string fullDevName;
					if (fdDevInfo.IpAddress != null) {
						fullDevName = fdDevInfo.IpAddress;
					} else if (fdDevInfo.DnsName != null) {
						fullDevName = fdDevInfo.DnsName;
					} else {
						fullDevName = "";
					}

					// The IsProductModeMirage3rd client connects by IP address and port; the other
					// client gets the device and the combined name.
					if (fdDevInfo.IsProductModeMirage3rd()) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] Connect To Mirage3rd");
						eError = FdSDKIF.M3SDKConnect( fdInfo.m3_ISDKv2, fdDevInfo.IpAddress, fdDevInfo.OpenApiPortNum, userName, passWord);
					} else {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] Connect To No Mirage3rd");
						eError = FdSDKIF.SDKConnect(fdInfo.cls_lSDKv2, fdDevInfo, fullDevName, userName, passWord);
					}
					waitForm.Close();

// Both the shortcut and a real attempt arrive here, so one result check handles either source.
chkresult:
					System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] SDKConnect : " + eError );
					if (eError == eFdSDKIFError.ERROR_NONE) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] Success to connect to device." );
						bRes = true;
						break;
					} else if (eError == eFdSDKIFError.ERROR_PASSWORD) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevConnect] Password to connect to device is invalid." );

						// Bit 1u, set for devices added through registration, presets the
						// save-password option shown in the dialog.
						bool bSave = (((fdDevInfo.Attribute & 1u) != 0) ?
							true : false);
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevConnect] bSave : " + bSave );

						OpenAPIPasswordForm openAPIPasswordForm = new OpenAPIPasswordForm(
							userName, passWord, 
							fdDevInfo.OpenApiPortNum,
							bSave,
							fdDevInfo.RegDevName,
							fdDevInfo.ModelName,
							fdDevInfo.IpAddress,
							fdDevInfo.SysName,
							bSave );

						// On OK the typed values are written back into fdDevInfo, so they are
						// saved with the device list later. The loop then retries.
						if(openAPIPasswordForm.ShowDialog() == DialogResult.OK) {
							userName = fdDevInfo.OpenApiLoginName = openAPIPasswordForm.UserName;
							passWord = fdDevInfo.OpenApiPassword = openAPIPasswordForm.Password;
							fdDevInfo.OpenApiPortNum = openAPIPasswordForm.PortNumber;
							fdDevInfo.SaveOpenApiPwd = openAPIPasswordForm.SavePassword;
							bSavePwd = false;
						} else {
							/// Cancel User Name/Password Dialog
							System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] Cancel to connect.");

							// In collective modes a cancel means this device is skipped. Answering
							// anything other than Yes to the prompt asks callers to stop the whole
							// run.
							if (startupMode != MainForm.StartupMode.AddDelete) {
								if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.YesNo, 
									MessageBoxIcon.Error) != DialogResult.Yes) {
									bAllflg = true;
								}
							}
							bRes = false;
							break;
						}
					} else {
						/// Fail registry device 
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] Fail to connect.");
						// Errors other than a bad password end the loop at once with false.
						bRes = false;
						break;
					}
				}
				System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevConnect] bResult : " + bRes );
				return bRes;
			}
			catch (Exception ex) 
			{
				System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, ex.ToString());
				return false;
			}
		}
		#endregion

		#region "Event processing"
		/// <summary>
		/// Logs in with the device admin password, with the same retry shape as DevConnect. It uses
		/// bit 1024 for its empty-password shortcut and PasswordSettingForm for the prompt. It
		/// returns true only on ERROR_NONE; a cancel in a collective mode can set bAllflg, and
		/// exceptions return false.
		/// </summary>
		public static bool DevLogin(DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3 cls_lSDKv2, FdDevInfo fdDevInfo, bool bTestflg, ref bool bAllflg )
		{
			try 
			{
				bool bRes = false;
				eFdSDKIFError eError =  eFdSDKIFError.ERROR_OTHER;

				// The device's admin password comes first; the default admin password fills it
				// only when defaults are on and the device has no saved admin password.
				String password = fdDevInfo.AdminPassword;

				// Priority of Default Connection Settings
				if (fdInfo.DefaultInfo.DefaultOnOff && !fdDevInfo.SaveAdminPwd){
					if ((password == null) || (password == "")) {
						password = fdInfo.DefaultInfo.AdminPassword;
					}
				}

				// Cleared after the first dialog so an entered password, even empty, is actually
				// tried.
				bool bSavePwd = true;
				while ( eError != eFdSDKIFError.ERROR_NONE ) {

					// Skips the network attempt and prompts when nothing is saved, bit 1024 is
					// clear, the defaults provide no saved admin password, and this is not a test
					// call.
					if ((password == null) || (password == "")) {
						if ((fdDevInfo.SaveAdminPwd == false) 
							&& ((fdDevInfo.Attribute & FDDBG_SDK_SDK_CONNECT_DUMMY) == 0)) {
							if (bSavePwd) {
								if (fdInfo.DefaultInfo.DefaultOnOff == false 
									|| (fdInfo.DefaultInfo.DefaultOnOff 
									&& !fdInfo.DefaultInfo.SaveAdminPwd)) {
									if (false == bTestflg) {
										eError = eFdSDKIFError.ERROR_PASSWORD;
										goto chkresult;
									}
								}
							}
						}
					}

					OpenAPISDKIFForm waitForm;

					if (false == bTestflg) {
						waitForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					} else {
						waitForm = new OpenAPISDKIFForm(fdDevInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					}
					waitForm.Show();
					waitForm.Update();

					// The login goes through the SDK client that matches the device type; the
					// third argument is passed as true in both branches.
					if (fdDevInfo.IsProductModeMirage3rd()) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevLogin] Login To Mirage3rd" );
						eError = FdSDKIF.M3DevLogin(fdInfo.m3_ISDKv2, password, true );
					} else {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevLogin] Login To No Mirage3rd" );
						eError = FdSDKIF.DevLogin(fdInfo.cls_lSDKv2, password, true);
					}
					waitForm.Close();

chkresult:
					System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevLogin] DevLogin : " + eError );
					if (eError == eFdSDKIFError.ERROR_NONE) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceInfo, "[MainForm.DevLogin] Success to login with Admin." );
						bRes = true;
						break;
					} else if (eError == eFdSDKIFError.ERROR_PASSWORD) {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevLogin] Password to longin to device is invalid." );

						bool bSave = (((fdDevInfo.Attribute & 1u) != 0) ?
							true : false);
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevConnect] bSave : " + bSave );

						// The dialog is prefilled from fdDevInfo.AdminPassword, not from the local
						// value that may hold the default password.
						PasswordSettingForm passwordSettingForm 
							= new PasswordSettingForm( fdDevInfo.AdminPassword, bSave, 
								fdDevInfo.RegDevName,
								fdDevInfo.ModelName,
								fdDevInfo.IpAddress,
								fdDevInfo.SysName,
								bSave);

						// On OK the new password and save choice are stored on the device and the
						// loop tries again.
						if(passwordSettingForm.ShowDialog() == DialogResult.OK) 
						{
							fdDevInfo.AdminPassword = passwordSettingForm.AdminPassword;
							password = fdDevInfo.AdminPassword;
							fdDevInfo.SaveAdminPwd = passwordSettingForm.SavePassword;
							bSavePwd = false;
						} else {
							System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevLogin] Cancel to login.");

							// Same abort-all question as DevConnect, again only outside AddDelete.
							if (startupMode != MainForm.StartupMode.AddDelete) {
								if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.YesNo, 
									MessageBoxIcon.Error) != DialogResult.Yes) {
									bAllflg = true;
								}
							}
							bRes = false;
							break;
						}
					} else {
						System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, "[MainForm.DevLogin] Fail to login with admin." );
						bRes = false;
						break;
					}
				}
				System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceWarning, "[MainForm.DevLogin] bResult : " + bRes );
				return bRes;
			}
			catch (Exception ex) 
			{
				System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, ex.ToString());
				return false;
			}
		}

		/// <summary>
		/// Shows ChangeDeviceForm over the shared fdInfo and returns true only for OK. The caller
		/// then re-initialises the form, because the current device may have changed.
		/// </summary>
		private static bool ChangeDevice() {
			try {
				bool result = false;

				ChangeDeviceForm changeDeviceForm = new ChangeDeviceForm(fdInfo);

				if (changeDeviceForm.ShowDialog() == DialogResult.OK) {
					result = true;
				}
				changeDeviceForm.Dispose();
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceWarning, "[MainForm.ChangeDevice] bResult : " + result );
				return result;
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
				return false;
			}
		}
		#endregion

		#region "Contorol				"
		/// <summary>
		/// Builds the single-device tab. It resets both sort toggles, sets the title, and fills the
		/// combo box on first use. With a current device it enables the controls and lists its
		/// fonts; with none it disables them and shows headers only.
		/// </summary>
		private void InitializeAddDeleteModeTab() {

			try {
				FontListClickColumn = -1;						
				DeviceListClickColumn = -1;						

				if (fdInfo.GetCurConDevInfo() != null)
				{
					SetMainFormTitle();
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceWarning,"[MainForm.InitializeAddDeleteModeTab] RegDevName : " + fdInfo.GetCurConDevInfo().RegDevName );
					DeviceNameTextBox.Text = fdInfo.GetCurConDevInfo().RegDevName;

					// The combo box is filled only when empty; its five entries must stay in
					// SelectFontMode order.
					if (FontFormListComboBox.Items.Count == 0)
					{
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode1"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode2"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode3"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode4"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode5"));
					}
					// Every rebuild starts on index 0, the PCLFont view.
					FontFormListComboBox.SelectedIndex = 0;
					FontFormListComboBox.Enabled = true;
					AddFontFormButton.Enabled = true;
					DeleteFontFormButton.Enabled = true;
					RefreshFontFormListButton.Enabled = true;
					FontFormListView.Enabled = true;
					InitializeFontFormListView();
					UpdateEnableFontList();
				}
				else
				{
					SetMainFormTitle();
					DeviceNameTextBox.Text = "";

					if (FontFormListComboBox.Items.Count == 0)
					{
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode1"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode2"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode3"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode4"));
						FontFormListComboBox.Items.Add(FdResource.GetString("TeldaDor_String_MNSelectMode5"));
					}
					FontFormListComboBox.SelectedIndex = 0;
					FontFormListComboBox.Enabled = false;
					// Without a device the items are cleared after the selection is set. The next
					// call with a device therefore finds the combo box empty and refills it.
					FontFormListComboBox.Items.Clear();
					AddFontFormButton.Enabled = false;
					DeleteFontFormButton.Enabled = false;
					RefreshFontFormListButton.Enabled = false;
					// Focus goes to the change-device button, the only useful action without a
					// device.
					ChangeDeviceButton.Select();
					FontFormListView.Enabled = false;
					InitializeFontFormListView();
					UpdateEnableFontList();
				}
			}
			catch (Exception exp) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, exp.ToString());
			}
		}
		/// <summary>
		/// Lists registered devices for collective add. Clear removes both columns and rows, so
		/// headers are re-added. Only devices flagged laNew or laExist and not laDelete appear.
		/// </summary>
		private void InitializeAddCollectivelyModeRegDevListView() {
			try {
				AddFontFormRegDeviceListView.Clear();
				string[] header = {
									  FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
									  FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3")
								  };
				// Column widths pair with the header array by index; the two arrays must keep the
				// same length.
				int[] width = {240, 120};
				for (int i=0; i<header.Length; i++) {
					AddFontFormRegDeviceListView.Columns.Add(new ColumnHeader());
					AddFontFormRegDeviceListView.Columns[i].Text = header[i];
					AddFontFormRegDeviceListView.Columns[i].Width = width[i];
				}

				for (int i=0; i<fdInfo.DevInfoList.Count; i++) {
					FdDevInfo dev = (FdDevInfo)fdInfo.DevInfoList[i];
					if ((dev.Attribute & (uint)FdDevInfo.eAttribute.laNew) != 0
						|| (dev.Attribute & (uint)FdDevInfo.eAttribute.laExist) != 0) {

						if ((dev.Attribute & (uint)FdDevInfo.eAttribute.laDelete) == 0) {
							ListViewItem lvi = new ListViewItem();
							lvi = AddFontFormRegDeviceListView.Items.Add(dev.RegDevName);

							// The DNS name is shown when known, otherwise the IP address.
							if (dev.DnsName != null) {
								lvi.SubItems.Add(dev.DnsName);
							} else {
								lvi.SubItems.Add(dev.IpAddress);
							}

							// Tag holds the device's index in DevInfoList.
							// AddFontFormCollectButtonClick reads it back, so the list must be
							// rebuilt whenever DevInfoList is replaced or reordered.
							lvi.Tag = i;
						}
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Shows the collective-add queue: only DevFontInfoList2 entries whose ExecFlags equal
		/// Adding exactly. Tag keeps the entry's index in DevFontInfoList2 for the edit and delete
		/// handlers.
		/// </summary>
		private void InitializeAddCollectivelyModeAddFontFormListView() {
			try {
				AddFontFormListView.Clear();
				string[] header = {
									  FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01"),
									  FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02"),
									  FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03"),
									  FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04"),
									  FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05")
								  };
				int[] width = {60, 60, 120, 60, 60};

				for (int i=0; i<header.Length; i++) {
					AddFontFormListView.Columns.Add(new ColumnHeader());
					AddFontFormListView.Columns[i].Text = header[i];
					AddFontFormListView.Columns[i].Width = width[i];
				}

				for (int i=0; i<fdInfo.DevFontInfoList2.Count; i++) {
					FdDevFontInfo fontinfo = (FdDevFontInfo)fdInfo.DevFontInfoList2[i];
					if (fontinfo.ExecFlags == FdExecFlags.Adding) {
						ListViewItem lvi = new ListViewItem();
						lvi = AddFontFormListView.Items.Add(FdResource.GetPDLTypeToString(fontinfo.PdlType));
						lvi.SubItems.Add(FdResource.GetFileTypeToString(fontinfo.FileType));
						lvi.SubItems.Add(Path.GetFileName(fontinfo.Name));
						if (fontinfo.PdlType == FdPdlType.PS) {
							lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
						} else {
							// The ID column shows the absolute value, so an ID of -12 displays as
							// 12. PS entries show the placeholder instead.
							int iposi = (fontinfo.Id < 0) ? -fontinfo.Id : fontinfo.Id ;
							lvi.SubItems.Add(iposi.ToString());
						}
						lvi.SubItems.Add(FdResource.GetSourceToString(fontinfo.Source));
						lvi.Tag = i;

						// Empty cells are shown as "-" so that a blank name or source is visible.
						for (int j=0; j<lvi.SubItems.Count; j++) {
							if (lvi.SubItems[j].Text == "") {
								lvi.SubItems[j].Text = "-";
							}
						}
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// The delete button on the single-device tab is usable only while the current view lists
		/// at least one row.
		/// </summary>
		private void UpdateEnableFontList() {
			try {
				if (0 < FontFormListView.Items.Count) {
					DeleteFontFormButton.Enabled = true;
				} else {
					DeleteFontFormButton.Enabled = false;
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Update Enable/Disable control
		/// </summary>
		private void UpdateEnableControlAddCollectivelyModeTab(CheckChange eCheckChange) {
			// Recomputes the collective-add buttons from selection and check state. Edit and
			// delete need exactly one selected queue row. Select-all and clear-all need any device
			// rows. The run button needs a checked device and a non-empty queue, adjusted by
			// eCheckChange while an ItemCheck is in progress.
			try {
				// **************************************
				// Edit and Delete
				// **************************************
				ListView.SelectedListViewItemCollection c = AddFontFormListView.SelectedItems;
				// Exactly one selected queue row is needed because the edit and delete handlers
				// act on SelectedItems[0] only.
				if (c.Count == 1) {
					EditAddFontFormListButton.Enabled   = true;
					DeleteAddFontFormListButton.Enabled = true;
				} else {
					EditAddFontFormListButton.Enabled   = false;
					DeleteAddFontFormListButton.Enabled = false;
				}

				// **************************************
				// Import and Export
				// **************************************
				// Export
				ListView.ListViewItemCollection d = AddFontFormListView.Items;
				if (d.Count == 0) {
					AddFontFormButton.Enabled = false;
				} else {
					AddFontFormButton.Enabled = true;
				}

				// **************************************
				// Select All Register Device and Clear All
				// **************************************
				if (0 < AddFontFormRegDeviceListView.Items.Count) {
					SelectAllAddDeviceListButton.Enabled = true;
					ClearAllAddDeviceListButton.Enabled  = true;
				} else {
					SelectAllAddDeviceListButton.Enabled = false;
					ClearAllAddDeviceListButton.Enabled  = false;
				}

				// **************************************
				// Check Device and Register font
				// **************************************
				bool bEnableRegist = false;
				// Stops at the first checked device; it counts only when the queue also has rows.
				foreach (ListViewItem lvi in AddFontFormRegDeviceListView.Items) {
					if (lvi.Checked) {
						if (0 < AddFontFormListView.Items.Count) {
							bEnableRegist = true;
						}
						break;
					}                
				}

				// Off forces the run button off, because CheckedItems still lists the device being
				// unchecked. On enables it when the queue has rows, because CheckedItems is still
				// empty. Example: no device checked, two queued fonts, the user ticks a device;
				// ItemCheck passes On and the button is enabled.
				if (eCheckChange == CheckChange.Off) {
					AddFontFormCollectButtobutton.Enabled = false;
				} else if (bEnableRegist || (eCheckChange == CheckChange.On && 0 < AddFontFormListView.Items.Count)) {
					AddFontFormCollectButtobutton.Enabled = true;
				} else {
					AddFontFormCollectButtobutton.Enabled = false;
				}
			}       
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Select AddCollectivelyTabPage
		/// </summary>
		private void InitializeAddCollectivelyModeTab() {
			// Resets the sort toggles, then rebuilds both list views before computing button
			// states, which read the rebuilt lists.
			try {
				AddCollectivelyDeviceListClickColumn = -1;						
				AddCollectivelyFontListClickColumn = -1;						

				SetMainFormTitle();
				InitializeAddCollectivelyModeRegDevListView();
				InitializeAddCollectivelyModeAddFontFormListView();

				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Builds the collective-delete device list from the same filter as the add tab. Tag is the
		/// DevInfoList index, and the buttons are refreshed at the end.
		/// </summary>
		private void InitializeDelCollectivelyModeRegDevListView() {
			try {
				DeleteFontFormRegDeviceListView.Clear();
				string[] header = {
									  FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
									  FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3")
								  };
				int[] width = {240, 120};
				for (int i=0; i<header.Length; i++) {
					DeleteFontFormRegDeviceListView.Columns.Add(new ColumnHeader());
					DeleteFontFormRegDeviceListView.Columns[i].Text = header[i];
					DeleteFontFormRegDeviceListView.Columns[i].Width = width[i];
				}

				for (int i=0; i<fdInfo.DevInfoList.Count; i++) {
					FdDevInfo dev = (FdDevInfo)fdInfo.DevInfoList[i];
					if ((dev.Attribute & (uint)FdDevInfo.eAttribute.laNew) != 0
						|| (dev.Attribute & (uint)FdDevInfo.eAttribute.laExist) != 0) {

						if ((dev.Attribute & (uint)FdDevInfo.eAttribute.laDelete) == 0) {
							ListViewItem lvi = new ListViewItem();
							lvi = DeleteFontFormRegDeviceListView.Items.Add(dev.RegDevName);

							if (dev.DnsName != null) {
								lvi.SubItems.Add(dev.DnsName);
							} else {
								lvi.SubItems.Add(dev.IpAddress);
							}

							lvi.Tag = i;
						}
					}
				}
				UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Shows delete candidates from DevFontInfoList3 and skips PS entries stored in RAM. Tag is
		/// the index in DevFontInfoList3, so skipped entries leave gaps in the Tag numbering rather
		/// than shifting it.
		/// </summary>
		private void InitializeDelCollectivelyModeDelFontFormListView() {
			try {
				DeleteFontFormListView.Clear();
				string[] header = {
									  FdResource.GetString("TeldaDor_String_MNFontLVHeader01"),
									  FdResource.GetString("TeldaDor_String_MNFontLVHeader02"),
									  FdResource.GetString("TeldaDor_String_MNFontLVHeader03"),
									  FdResource.GetString("TeldaDor_String_MNFontLVHeader05"),
									  FdResource.GetString("TeldaDor_String_MNFontLVHeader06"),
								  };
				int[] width = {60, 60, 60, 155, 60};
				for (int i=0; i<header.Length; i++) {
					DeleteFontFormListView.Columns.Add(new ColumnHeader());
					DeleteFontFormListView.Columns[i].Text = header[i];
					DeleteFontFormListView.Columns[i].Width = width[i];
				}

				/// Update Font List
				for (int i=0; i<fdInfo.DevFontInfoList3.Count; i++) {
					FdDevFontInfo fontinfo = (FdDevFontInfo)fdInfo.DevFontInfoList3[i];
					if (fontinfo.PdlType == FdPdlType.PS && fontinfo.Source == FdSource.Ram){
						/// Not add PS font(RAM) disp
					} else {
						ListViewItem lvi = new ListViewItem();
						lvi = DeleteFontFormListView.Items.Add(FdResource.GetPDLTypeToString(fontinfo.PdlType));
						lvi.SubItems.Add(FdResource.GetFileTypeToString(fontinfo.FileType));
						lvi.SubItems.Add(FdResource.GetSourceToString(fontinfo.Source));
						lvi.SubItems.Add(Path.GetFileName(fontinfo.Name));
						if (fontinfo.PdlType == FdPdlType.PS) {
							lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
						} else {
							// As on the add tab, PCL IDs appear as absolute values and PS entries
							// get the placeholder.
							int iposi = (fontinfo.Id < 0) ? -fontinfo.Id : fontinfo.Id ;
							lvi.SubItems.Add(iposi.ToString());
						}

						lvi.Tag = i;

						for (int j=0; j<lvi.SubItems.Count; j++) {
							if (lvi.SubItems[j].Text == "") {
								lvi.SubItems[j].Text = "-";
							}
						}
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Update Enable/Disable control
		/// </summary>
		private void UpdateEnableControlDelCollectivelyModeTab(CheckChange eCheckChange, bool bCheckFont, bool bDevListFlg) {
			// Sets the collective-delete buttons. bCheckFont tells whether the triggering
			// ItemCheck came from the font list, and together with eCheckChange it treats that
			// list's first new check as already made. The delete button needs a checked font and a
			// checked device.
			try {
				// **************************************
				// Select All Register Device and Clear All(Device)
				// **************************************
				if (0 < DeleteFontFormRegDeviceListView.Items.Count) {
					SelectAllDelDeviceListButton.Enabled = true;
					ClearAllDelDeviceListButton.Enabled = true;
					RetrieveDeviceButton.Enabled = true;
				} else {
					SelectAllDelDeviceListButton.Enabled = false;
					ClearAllDelDeviceListButton.Enabled = false;
					RetrieveDeviceButton.Enabled = false;
				}

				// **************************************
				// Select All Font and Clear All(Font)
				// **************************************
				if (0 < DeleteFontFormListView.Items.Count) {
					SelectAllDelFontListButton.Enabled = true;
					ClearAllDelFontListButton.Enabled = true;
				} else {
					SelectAllDelFontListButton.Enabled = false;
					ClearAllDelFontListButton.Enabled = false;
				}

				// **************************************
				// Check Device and Delete font
				// **************************************
				bool bDeleteFontYes = false;

				// A font qualifies if it is checked, or, when the font list is getting its first
				// check, the first row qualifies. The device test then applies the same rule with
				// roles swapped. Example: one device is checked and the user ticks the first font;
				// bCheckFont is true with On, the first font qualifies, the checked device is
				// found, and the button is enabled. Only the first qualifying font is examined.
				foreach (ListViewItem lvif in DeleteFontFormListView.Items) {
					if (lvif.Checked || (bCheckFont && (eCheckChange == MainForm.CheckChange.On))) {

						foreach (ListViewItem lvi in DeleteFontFormRegDeviceListView.Items) {

							if (lvi.Checked || (!bCheckFont && (eCheckChange == MainForm.CheckChange.On))) {
								bDeleteFontYes = true;
								break;
							}
						}
						break;
					}               
				}

				// Off disables the button regardless of the loop result, since the last check in
				// one of the lists is being removed.
				if (eCheckChange == MainForm.CheckChange.Off) {
					DeleteFontFormCollectButtobutton.Enabled = false;
				} else if (bDeleteFontYes) {
					DeleteFontFormCollectButtobutton.Enabled = true;
				} else {
					DeleteFontFormCollectButtobutton.Enabled = false;
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}

		}
		/// <summary>
		/// Resets the delete-tab sort toggles and rebuilds both lists; the device list rebuild also
		/// refreshes the buttons.
		/// </summary>
		private void InitializeDeleteCollectivelyModeTab() {
			try {

				DeleteCollectivelyDeviceListClickColumn = -1;						
				DeleteCollectivelyFontListClickColumn = -1;						

				SetMainFormTitle();
				InitializeDelCollectivelyModeRegDevListView();
				InitializeDelCollectivelyModeDelFontFormListView();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Removes all tab pages, then adds back only the page for startupMode and initialises it.
		/// The save menu works only on the single-device tab with a connected device, because
		/// SaveAsList reads the current device.
		/// </summary>
		private void InitializeMainFrom() {
			try {
				ModeTabControl.TabPages.Clear();
				if (MainForm.startupMode == MainForm.StartupMode.AddDelete) {
					ModeTabControl.TabPages.Add(this.AddDeleteTabPage);
					InitializeAddDeleteModeTab();
				} else if (MainForm.startupMode == MainForm.StartupMode.AddCollectively) {
					ModeTabControl.TabPages.Add(this.AddCollectTabPage);
					InitializeAddCollectivelyModeTab();
				} else {
					ModeTabControl.TabPages.Add(this.DeleteCollectTabPage);
					InitializeDeleteCollectivelyModeTab();
				}

				if (MainForm.startupMode == MainForm.StartupMode.AddDelete
					&& fdInfo.GetCurConDevInfo() != null) {
					MenuItemSave.Enabled = true;
				} else {
					MenuItemSave.Enabled = false;
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Rebuilds the single-device font view. With no current device only headers are shown.
		/// Otherwise the columns come from FdResource, and rows from DevFontInfoList are filtered
		/// by the combo selection.
		/// </summary>
		private void InitializeFontFormListView() {
			try {
				FontFormListView.Clear();

				/// Add to ListView
				if (fdInfo.GetCurConDevInfo() == null) {
					string[] header = FdResource.GetHeaderStringArrayOfFontListView(false);
					int[] width = FdResource.GetHeaderIntArrayOfFontListView(false);

					for (int i=0; i<width.Length; i++) {
						FontFormListView.Columns.Add(new ColumnHeader());
						FontFormListView.Columns[i].Text = header[i];
						FontFormListView.Columns[i].Width = width[i];
					}
				} else {
					MainForm.SelectFontMode eSelFontMode = (MainForm.SelectFontMode)FontFormListComboBox.SelectedIndex;
					bool bProductModeMirage3rd = fdInfo.GetCurConDevInfo().IsProductModeMirage3rd();
					// IsProductModeMirage3rd devices viewed as PCL fonts or All get the wider
					// header set. Its extra four cells per row are filled below; FdResource
					// decides the actual header count.
					bool bFontMode = (bProductModeMirage3rd && (((eSelFontMode == MainForm.SelectFontMode.PCLFont) || (eSelFontMode == MainForm.SelectFontMode.All)))) ? true : false;

					string[] header = FdResource.GetHeaderStringArrayOfFontListView( bFontMode );
					int[] width = FdResource.GetHeaderIntArrayOfFontListView( bFontMode );

					for (int i=0; i<width.Length; i++) {
						FontFormListView.Columns.Add(new ColumnHeader());
						FontFormListView.Columns[i].Text = header[i];
						FontFormListView.Columns[i].Width = width[i];
					}

					/// Update Font List
					foreach (FdDevFontInfo fontinfo in fdInfo.DevFontInfoList) {
						// The filter reads the combo index, so the combo box must already hold a
						// valid selection.
						if (IsEnableFdDevFontInfo(fontinfo)) {
							ListViewItem lvi = new ListViewItem();
							lvi = FontFormListView.Items.Add(FdResource.GetPDLTypeToString(fontinfo.PdlType));
							// Entries already added or deleted in this session are drawn grey but
							// kept in the list.
							if ((fontinfo.ExecFlags == FdExecFlags.Added)
								|| (fontinfo.ExecFlags == FdExecFlags.Deleted)) {
								lvi.ForeColor = System.Drawing.Color.LightGray;
							}				
							lvi.SubItems.Add(FdResource.GetFileTypeToString(fontinfo.FileType));
							lvi.SubItems.Add(FdResource.GetSourceToString(fontinfo.Source));
							lvi.SubItems.Add(fontinfo.Name);
							// Internal PCL5 fonts and all PS entries show a placeholder ID instead
							// of the number.
							if (((fontinfo.PdlType == FdPdlType.PCL5) && (fontinfo.FileType == FdFileType.Font) && (fontinfo.Source == FdSource.Internal))
								|| (fontinfo.PdlType == FdPdlType.PS)) {
								lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
							} else {
								lvi.SubItems.Add(fontinfo.Id.ToString());
							}
							// The four extra cells are always appended in the wide mode so every
							// row has the same cell count. Real values appear only for PCL5 fonts
							// not flagged Added.
							if (bFontMode) {
								if ((fontinfo.PdlType == FdPdlType.PCL5) && (fontinfo.FileType == FdFileType.Font)&& (fontinfo.ExecFlags != FdExecFlags.Added)) {
									lvi.SubItems.Add(FdResource.GetPitchToString(fontinfo.Pitch, fontinfo.Scalable));
									lvi.SubItems.Add(FdResource.GetHeightToString(fontinfo.Height, fontinfo.Scalable));
									lvi.SubItems.Add(FdResource.GetOrientationToString(fontinfo.Orientation));
									lvi.SubItems.Add(FdResource.GetWeightToString(fontinfo.Weight));
								} else {
									lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
									lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
									lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
									lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
								}
							}
						}
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// The four save handlers differ only in title and SelectSaveMode. OverwritePrompt is off
		/// and replaced by a Yes/No box. SaveAsList then deletes and recreates the file, and a
		/// false result shows an error.
		/// </summary>
		private void MenuItemSavePCLFontListClick(object sender, System.EventArgs e) {
			try {
				SaveFileDialog saveFileDialog = new SaveFileDialog();
				saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_MNCsvFilter");
				saveFileDialog.Title = FdResource.GetString("TeldaDor_String_TITLESavePCLFontList");
				saveFileDialog.OverwritePrompt = false;

				if (saveFileDialog.ShowDialog() == DialogResult.OK) {
					if (File.Exists(saveFileDialog.FileName) == true) {
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"), 
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo, 
							MessageBoxIcon.Warning) == DialogResult.No) {
							return;
						}
					}
					if ( SaveAsList(saveFileDialog.FileName, SelectSaveMode.PCLFont ) !=  true) {
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg16"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}       
				saveFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void MenuItemSavePCLFormListClick(object sender, System.EventArgs e) {
			try {
				SaveFileDialog saveFileDialog = new SaveFileDialog();
				saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_MNCsvFilter");
				saveFileDialog.Title = FdResource.GetString("TeldaDor_String_TITLESavePCLFormList");
				saveFileDialog.OverwritePrompt = false;

				if (saveFileDialog.ShowDialog() == DialogResult.OK) {
					if (File.Exists(saveFileDialog.FileName) == true) {
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"), 
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo, 
							MessageBoxIcon.Warning) == DialogResult.No) {
							return;
						}
					}
					if ( SaveAsList(saveFileDialog.FileName, SelectSaveMode.PCLForm ) != true) {
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg16"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}       
				saveFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void MenuItemSavePSFontListClick(object sender, System.EventArgs e) {
			try {
				SaveFileDialog saveFileDialog = new SaveFileDialog();
				saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_MNCsvFilter");
				saveFileDialog.Title = FdResource.GetString("TeldaDor_String_TITLESavePSFontList");
				saveFileDialog.OverwritePrompt = false;

				if (saveFileDialog.ShowDialog() == DialogResult.OK) {
					if (File.Exists(saveFileDialog.FileName) == true) {
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"), 
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo, 
							MessageBoxIcon.Warning) == DialogResult.No) {
							return;
						}
					}
					if ( SaveAsList(saveFileDialog.FileName, SelectSaveMode.PSFont ) != true) {
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg16"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}       
				saveFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void MenuItemSavePSFormListClick(object sender, System.EventArgs e) {
			try {
				SaveFileDialog saveFileDialog = new SaveFileDialog();
				saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_MNCsvFilter");
				saveFileDialog.Title = FdResource.GetString("TeldaDor_String_TITLESavePSFormList");
				saveFileDialog.OverwritePrompt = false;

				// Save List to file
				if (saveFileDialog.ShowDialog() == DialogResult.OK) {
					if (File.Exists(saveFileDialog.FileName) == true) {
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"), 
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo, 
							MessageBoxIcon.Warning) == DialogResult.No) {
							return;
						}
					}
					if ( SaveAsList(saveFileDialog.FileName, SelectSaveMode.PSForm ) != true) {
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg16"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}       
				saveFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Close raises Closing, so the exit confirmation and disconnect in MainFormClosing still
		/// apply.
		/// </summary>
		private void MenuItemExitClick(object sender, System.EventArgs e) {
			try {
				Close();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Acts only when AddDelete isn't already checked, so picking the current mode doesn't
		/// rebuild the page.
		/// </summary>
		private void MenuItemAddDeleteClick(object sender, System.EventArgs e) {
			try {
				if (MenuItemAddDelete.Checked == false) {
					/// change mode
					MainForm.startupMode = MainForm.StartupMode.AddDelete;
					SetMenuItemSelectMode();
					/// initialize main form
					InitializeMainFrom();
					ChangeDeviceButton.Focus();
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Leaving single-device mode with a connected device needs confirmation (Cancel is the
		/// default button). On OK the current device and its font list are dropped. The button
		/// refresh at the end runs even when the mode was already selected.
		/// </summary>
		private void MenuItemAddCollectClick(object sender, System.EventArgs e) {
			try {
				if (MainForm.startupMode == MainForm.StartupMode.AddDelete 
					&& fdInfo.GetCurConDevInfo() != null) {
					if (MessageBox.Show(this, FdResource.GetString("TeldaDor_String_CMWarningMsg200"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OKCancel, 
						MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.Cancel)
					{
						return;
					}
					
					fdInfo.ClearCurConDevInfo();
					fdInfo.DevFontInfoList.Clear();
				}
				if (MenuItemAddCollect.Checked == false) {
					/// change mode
					MainForm.startupMode = MainForm.StartupMode.AddCollectively;
					SetMenuItemSelectMode();
					/// initialize main form
					InitializeMainFrom();
					AddFontFormRegDeviceListView.Focus();
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);	
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Same confirmation and reset as the add-collectively switch, ending with a refresh of the
		/// delete-tab buttons.
		/// </summary>
		private void MenuItemDeleteCollectClick(object sender, System.EventArgs e) {
			try {
				if (MainForm.startupMode == MainForm.StartupMode.AddDelete 
					&& fdInfo.GetCurConDevInfo() != null) {
					if (MessageBox.Show(this, FdResource.GetString("TeldaDor_String_CMWarningMsg200"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OKCancel, 
						MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.Cancel)
					{
						return;
					}
					fdInfo.ClearCurConDevInfo();
					fdInfo.DevFontInfoList.Clear();
				}
				if (MenuItemDeleteCollect.Checked == false) {
					/// change mode
					MainForm.startupMode = MainForm.StartupMode.DeleteCollectively;
					SetMenuItemSelectMode();
					/// initialize main form
					InitializeMainFrom();
					DeleteFontFormRegDeviceListView.Focus();
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);		
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// RegDeviceForm edits CopyTo copies. Only on OK does the copy list replace DevInfoList,
		/// followed by ClearRegDevInfoDEL and saving through BinData. The collective device lists
		/// are rebuilt because their Tag values index the replaced list.
		/// </summary>
		private void MenuItemRegDeviceClick(object sender, System.EventArgs e) {
			try {
				ArrayList copyDevInfoList = new ArrayList();
				foreach (FdDevInfo fduf in fdInfo.DevInfoList) {
					copyDevInfoList.Add(fduf.CopyTo());
				}

				RegDeviceForm regDeviceForm = new RegDeviceForm(fdInfo, copyDevInfoList);
				if (regDeviceForm.ShowDialog() == DialogResult.OK) {
					fdInfo.DevInfoList	= copyDevInfoList;
					fdInfo.ClearRegDevInfoDEL();
					fdInfo.DevInfoListToBinData();
					fdInfo.BinData.SetFdDataToBinRegistryKey();
					if (MainForm.startupMode == MainForm.StartupMode.AddCollectively) {
						InitializeAddCollectivelyModeRegDevListView();
						UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
					} else if (MainForm.startupMode == MainForm.StartupMode.DeleteCollectively) {
						InitializeDelCollectivelyModeRegDevListView();
						UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
					}
				}
				regDeviceForm.Dispose();
			}           
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// On OK the edited defaults replace DefaultInfo and are saved. DevConnect and DevLogin
		/// read them on the next connect.
		/// </summary>
		private void MenuItemDefaultDevPswdClick(object sender, System.EventArgs e) {
			try {
				DefaultDevPswdForm defaultDevPswdForm = new DefaultDevPswdForm(fdInfo.DefaultInfo);

				if (defaultDevPswdForm.ShowDialog() == DialogResult.OK) {
					fdInfo.DefaultInfo = defaultDevPswdForm.pFdDefaultInfo;
					fdInfo.DefaultInfoToBinData();
					fdInfo.BinData.SetFdDataToBinRegistryKey();
				}
				defaultDevPswdForm.Dispose();
			}           
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void MenuItemFontDLHelpClick(object sender, System.EventArgs e) {
			try {
				FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page1);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void MenuItemAboutFontDLClick(object sender, System.EventArgs e) {
			try {
				AboutForm aboutForm = new AboutForm();
				aboutForm.ShowDialog();
				aboutForm.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Asks before closing; the default button is No, which cancels. On Yes the current
		/// device's SDK connection is dropped. With no current device the call throws inside the
		/// try, the exception is logged, and closing still goes ahead because Cancel was already
		/// false.
		/// </summary>
		private void MainFormClosing(object sender, System.ComponentModel.CancelEventArgs e) {
			try {
				if (MessageBox.Show(this, FdResource.GetString("TeldaDor_String_MNWarningMsg1"),
					FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.YesNo, 
					MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.No)
				{
					e.Cancel = true;
				} else {
					e.Cancel = false;
					if (fdInfo.GetCurConDevInfo().IsProductModeMirage3rd()) {
						FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
					} else {
						FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Encodes a string in the ANSI code page of the current UI culture (for example 932 for
		/// Japanese, 1252 for English) and writes the bytes. Characters outside that code page are
		/// replaced by the encoding's fallback. Write or encoding exceptions are logged and not
		/// rethrown.
		/// </summary>
		public static void FdWriteString(FileStream fs, string unicodeString) {
			try {
				System.Text.Encoding systemEncode = System.Text.Encoding.GetEncoding(Thread.CurrentThread.CurrentUICulture.TextInfo.ANSICodePage);
				Encoding unicodeEncode = Encoding.Unicode;
				byte[] unicodeByte = unicodeEncode.GetBytes(unicodeString);
				byte[] systemByte = Encoding.Convert(unicodeEncode, systemEncode , unicodeByte);
				fs.Write(systemByte, 0, systemByte.Length);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Writes a CSV-style file: one header row from FdResource, then one row per matching
		/// record. Any existing file is deleted first. Returns true once the chosen branch
		/// finishes, false for an unknown mode or an exception before that point.
		/// </summary>
		private bool SaveAsList(string fileName, SelectSaveMode mode) {

			try {
				bool result = false;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					string.Format("[MainForm.SaveAsList] fileName : {0}, mode : {1}", fileName, mode));

				switch (mode) {
					case SelectSaveMode.PCLFont :
					case SelectSaveMode.PCLForm :
					case SelectSaveMode.PSFont :
					case SelectSaveMode.PSForm :
						if (File.Exists(fileName)) {
							File.Delete(fileName);
						}

						// File.Create with a 1024-byte buffer; the using block flushes and closes
						// the stream even when a row fails.
						using (FileStream fs = File.Create(fileName, 1024)) {

							// Output Header
							bool bFontMode = fdInfo.GetCurConDevInfo().IsProductModeMirage3rd() && 
								(mode == MainForm.SelectSaveMode.PCLFont);
							// The wide header set is used only for a PCL font list of an
							// IsProductModeMirage3rd device, matching the four extra cells written
							// per row below.
							string[] header = FdResource.GetHeaderStringArrayOfFontListView( bFontMode );
							// Header cells are separated by the CSV delimiter, and the last one
							// ends with CR LF instead.
							for (int header_Count=0; header_Count<header.Length; header_Count++) {
								// with csv Delimiter instead of tab as it is CSV
								if (header_Count != header.Length -1) {
									FdWriteString(fs, header[header_Count] + FdResource.GetCSVDelimiterChar());
								} else {
									FdWriteString(fs, header[header_Count] + FdResource.GetCRAndLFString());
								}
							}

							// Update Font List
							foreach (FdDevFontInfo fontinfo in fdInfo.DevFontInfoList) {
								if (IsEnableFdDevFontInfo(fontinfo, mode)) {
									// Data cells each end with the delimiter, including the last,
									// before the final CR LF. A five-cell row therefore carries
									// five delimiters, while the header carries four. The ID is
									// written raw, so negative IDs keep their sign here.
									FdWriteString(fs, FdResource.GetPDLTypeToString(fontinfo.PdlType) + FdResource.GetCSVDelimiterChar());
									FdWriteString(fs, FdResource.GetFileTypeToString(fontinfo.FileType) + FdResource.GetCSVDelimiterChar());
									FdWriteString(fs, FdResource.GetSourceToString(fontinfo.Source) + FdResource.GetCSVDelimiterChar());
									FdWriteString(fs, fontinfo.Name + FdResource.GetCSVDelimiterChar());
									FdWriteString(fs, fontinfo.Id.ToString() + FdResource.GetCSVDelimiterChar());
									if (bFontMode) {
										if ((fontinfo.PdlType == FdPdlType.PCL5) && (fontinfo.FileType == FdFileType.Font)) {
											FdWriteString(fs, FdResource.GetPitchToString(fontinfo.Pitch, fontinfo.Scalable) + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetHeightToString(fontinfo.Height, fontinfo.Scalable) + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetOrientationToString(fontinfo.Orientation) + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetWeightToString(fontinfo.Weight) + FdResource.GetCSVDelimiterChar());
										} else {
											FdWriteString(fs, FdResource.GetListViewSpaceChar() + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetListViewSpaceChar() + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetListViewSpaceChar() + FdResource.GetCSVDelimiterChar());
											FdWriteString(fs, FdResource.GetListViewSpaceChar() + FdResource.GetCSVDelimiterChar());
										}
									}
									FdWriteString(fs, FdResource.GetCRAndLFString());
								}
							}
						}
						result = true;
						break;

					// The log export writes one row per DevLogInfoList entry, with its time
					// formatted by GetTimeInfoToString.
					case SelectSaveMode.Log :
						if (File.Exists(fileName)) {
							File.Delete(fileName);
						}
						
						using (FileStream fs = File.Create(fileName, 1024)) {
							// Output Header
							string[] header = FdResource.GetHeaderStringArrayOfLogListView();
							for (int header_Count=0; header_Count<header.Length; header_Count++) {
								if (header_Count != header.Length -1) {
									FdWriteString(fs, header[header_Count] + FdResource.GetCSVDelimiterChar());
								} else {
									FdWriteString(fs, header[header_Count] + FdResource.GetCRAndLFString());
								}
							}

							// Update Log List
							foreach (FdDevLogInfo devlogInfo in fdInfo.DevLogInfoList) {
								FdWriteString(fs, GetTimeInfoToString(devlogInfo.TimeInfo) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetResultToString(devlogInfo.Result) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetOperationTypeToString(devlogInfo.OprtType) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetPDLTypeToString(devlogInfo.PdlType) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetFileTypeToString(devlogInfo.FileType) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, devlogInfo.Id.ToString() + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, devlogInfo.Name + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, devlogInfo.Id.ToString() + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetSourceToString(devlogInfo.Source) + FdResource.GetCSVDelimiterChar());
								FdWriteString(fs, FdResource.GetResultDetailToString(devlogInfo.Result) + FdResource.GetCRAndLFString());
							}
						}
						result = true;
						break;

					default :
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceWarning,
							"[MainForm.SaveAsList] Mode is invalid, mode : " + mode);
						result = false;
						break;
				}

				return result;
			} catch (Exception exp) {
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError, exp.ToString());
				return false;
			}
		}
		/// <summary>
		/// Builds a DateTime from the stored fields with seconds and milliseconds zeroed, using the
		/// en-US Gregorian calendar. Out-of-range fields, such as month 0, throw inside the try and
		/// give null. The "g" short date and time pattern is applied by string.Format with the
		/// thread's current culture.
		/// </summary>
		public static string GetTimeInfoToString(FdTimeInfo timeInfo) {
			try {
				// It must save log as en-US format, and must NOT save if CultureUI was changed.
				CultureInfo usCulture = new CultureInfo( "en-US", false );
				Calendar gregCalendar = usCulture.Calendar;
				DateTime dt = new DateTime( (int)timeInfo.Year, (int)timeInfo.Month, (int)timeInfo.Day, (int)timeInfo.Hour, (int)timeInfo.Minute, 0, 0, gregCalendar );
				return string.Format("{0:g}", dt);
			}
			catch (Exception exp) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, exp.ToString());
				return null;
			}
		}
		/// <summary>
		/// Re-initialises the form only when the device dialog returned OK, then returns focus to
		/// the button.
		/// </summary>
		private void ChangeDeviceButtonClick(object sender, System.EventArgs e) {
			try {
				if (ChangeDevice()) {
					InitializeMainFrom();
				}
				ChangeDeviceButton.Focus();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// The add dialog works directly on the shared fdInfo; this handler doesn't rebuild the
		/// font view afterwards.
		/// </summary>
		private void AddFontFormButtonClick(object sender, System.EventArgs e) {
			try {
				AddFontForm addFontForm = new AddFontForm(fdInfo);
				addFontForm.ShowDialog();
				addFontForm.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void DeleteFontFormButtonClick(object sender, System.EventArgs e) {
			try {
				DeleteFontForm deleteFontForm = new DeleteFontForm(fdInfo);
				deleteFontForm.ShowDialog();
				deleteFontForm.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Refreshes the current device's fonts on the connection left open earlier: admin login,
		/// RefreshFonts job, rebuild the view, then log out. A busy worker thread or a cancelled
		/// job shows a warning and logs out without rebuilding.
		/// </summary>
		private void RefreshFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				bool bAllFlg = false;
				if (DevLogin(fdInfo.cls_lSDKv2, fdInfo.GetCurConDevInfo(), false, ref bAllFlg) != true) {
					MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}

				DialogResult result = DialogResult.None;

				if (OpenAPISDKIFForm.IsThreadAlive() == true) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
						"[MainForm.RefreshFontFormListButtonClick] Running the other thread.");
					result = DialogResult.Cancel;
				} else {
					OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm( fdInfo, FdSDKIF.eOpenAPISDKIFKind.RefreshFonts );
					result = openAPISDKIFForm.ShowDialog();
					openAPISDKIFForm.Dispose();
				}    

				if (result == DialogResult.Cancel) {
					MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					if (fdInfo.GetCurConDevInfo().IsProductModeMirage3rd()) {
						FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2 );
					} else {
						FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
					}
					return;
				}

				// Initialize Control
				FontListClickColumn = -1;						
				InitializeFontFormListView();
				UpdateEnableFontList();
				if (fdInfo.GetCurConDevInfo().IsProductModeMirage3rd()) {
					FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2 );
				} else {
					FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Filters rows by the combo selection: PCL or PS, crossed with font or macro (form), or
		/// all. An index outside the enum gives false.
		/// </summary>
		private bool IsEnableFdDevFontInfo(FdDevFontInfo devFontInfo) {
			try {
				bool bResult = false;
				MainForm.SelectFontMode eSelFontMode = (MainForm.SelectFontMode)FontFormListComboBox.SelectedIndex;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					string.Format("[MainForm.IsEnableFdDevFontInfo] mode : {0}, PdlType : {1}, FileType : {2}", eSelFontMode, devFontInfo.PdlType, devFontInfo.FileType));

				switch (eSelFontMode) {
					case MainForm.SelectFontMode.PCLFont :
						if ((devFontInfo.PdlType == FdPdlType.PCL5) && (devFontInfo.FileType == FdFileType.Font)) {
							bResult = true;
						}
						break;

					case MainForm.SelectFontMode.PCLForm :
						if ((devFontInfo.PdlType == FdPdlType.PCL5) && (devFontInfo.FileType == FdFileType.Macro)) {
							bResult = true;
						}
						break;

					case MainForm.SelectFontMode.PSFont :
						if ((devFontInfo.PdlType == FdPdlType.PS)   && (devFontInfo.FileType == FdFileType.Font)) {
							bResult = true;
						}
						break;

					case MainForm.SelectFontMode.PSForm :
						if ((devFontInfo.PdlType == FdPdlType.PS)   && (devFontInfo.FileType == FdFileType.Macro)) {
							bResult = true;
						}
						break;

					case MainForm.SelectFontMode.All :
						bResult = true;
						break;
				}

				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.IsEnableFdDevFontInfo] result : " + bResult);

				return bResult;

			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
				return false;
			}
		}
		/// <summary>
		/// Same filter driven by the save mode. There is no All case, so Log or any other mode
		/// matches nothing.
		/// </summary>
		private bool IsEnableFdDevFontInfo(FdDevFontInfo devFontInfo, MainForm.SelectSaveMode mode) {
			try {
				bool bResult = false;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					string.Format("[MainForm.IsEnableFdDevFontInfo] mode : {0}, PdlType : {1}, FileType : {2}", mode, devFontInfo.PdlType, devFontInfo.FileType));

				switch (mode) {
					case MainForm.SelectSaveMode.PCLFont :
						if ((devFontInfo.PdlType == FdPdlType.PCL5) && (devFontInfo.FileType == FdFileType.Font)) {
							bResult = true;
						}
						break;

					case MainForm.SelectSaveMode.PCLForm :
						if ((devFontInfo.PdlType == FdPdlType.PCL5) && (devFontInfo.FileType == FdFileType.Macro)) {
							bResult = true;
						}
						break;

					case MainForm.SelectSaveMode.PSFont :
						if ((devFontInfo.PdlType == FdPdlType.PS)   && (devFontInfo.FileType == FdFileType.Font)) {
							bResult = true;
						}
						break;

					case MainForm.SelectSaveMode.PSForm :
						if ((devFontInfo.PdlType == FdPdlType.PS)   && (devFontInfo.FileType == FdFileType.Macro)) {
							bResult = true;
						}
						break;
				}

				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.IsEnableFdDevFontInfo] result : " + bResult);

				return bResult;

			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
				return false;
			}
		}
		/// <summary>
		/// A new view selection resets the sort toggle and rebuilds the list, since the column set
		/// can change with the selection.
		/// </summary>
		private void FontFormListComboBoxSelectionChangeCommitted(object sender, System.EventArgs e) {
			try {
				FontListClickColumn = -1;						
				InitializeFontFormListView();
				UpdateEnableFontList();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Flips the sort toggle, then installs a fresh comparer for the clicked column. Assigning
		/// ListViewItemSorter already sorts the list; Sort repeats it with the same comparer.
		/// </summary>
		private void FontFormListViewColumnClick(object sender, ColumnClickEventArgs e) {
			try {
				FontListClickColumn = (FontListClickColumn == e.Column) ? -1 : e.Column;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.FontFormListViewColumnClick] e.Column : " + e.Column);
				FontFormListView.ListViewItemSorter = new FontFormListViewItemComparer(e.Column);
				FontFormListView.Sort();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Setting Checked raises ItemCheck once per row. The final call with Normal then
		/// recomputes the buttons from the finished state.
		/// </summary>
		private void SelectAllAddDeviceListButtonClick(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<AddFontFormRegDeviceListView.Items.Count; i++) {
					AddFontFormRegDeviceListView.Items[i].Checked = true;
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void ClearAllAddDeviceListButtonClick(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<AddFontFormRegDeviceListView.Items.Count; i++) {
					AddFontFormRegDeviceListView.Items[i].Checked = false;
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Opens FontSettingForm with no existing entry, a device built from DefaultInfo, and
		/// option value 0x01. On OK the new entry is appended to DevFontInfoList2 and the view
		/// rebuilt. Adding is disabled once the view reaches maxList rows.
		/// </summary>
		private void AddFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				bool bResult = false;
				FontSettingForm fontSetting = new FontSettingForm(null, new FdDevInfo(fdInfo.DefaultInfo), fdInfo, 0x01);
				bResult = (fontSetting.ShowDialog() == DialogResult.OK) ? true : false;
				if (bResult) {
					FdDevFontInfo newFdDevFontInfo = fontSetting.fdDevFontInfo;
					fdInfo.DevFontInfoList2.Add(newFdDevFontInfo);
					InitializeAddCollectivelyModeAddFontFormListView();
					if (AddFontFormListView.Items.Count >= maxList) {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							"[MainForm.AddFontFormListButtonClick] Max. registed font...");
						AddFontFormListButton.Enabled = false;
					}
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
				fontSetting.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Edits the queue entry found through the selected row's Tag. The handler stores nothing
		/// back itself; it logs fontSetting.fdDevFontInfo and rebuilds the view from
		/// DevFontInfoList2.
		/// </summary>
		private void EditAddFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				bool bResult = false;
				ListView.SelectedListViewItemCollection slvic = AddFontFormListView.SelectedItems;

				if (slvic.Count == 1) {
					int pos = (int)slvic[0].Tag;
					FontSettingForm fontSetting = new FontSettingForm(( FdDevFontInfo )fdInfo.DevFontInfoList2[pos], fdInfo.GetCurConDevInfo(), fdInfo, 0x01 );
					bResult = (fontSetting.ShowDialog() == DialogResult.OK) ? true : false;
					if (bResult) {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							string.Format("[MainForm.EditAddFontFormListButtonClick] Eidt to list.(PDL : {0}, Type : {1}, File : {2}, ID : {3}, Dest : {4}",
							fontSetting.fdDevFontInfo.PdlType,
							fontSetting.fdDevFontInfo.FileType,
							fontSetting.fdDevFontInfo.Name,
							fontSetting.fdDevFontInfo.Id,
							fontSetting.fdDevFontInfo.Source));
						InitializeAddCollectivelyModeAddFontFormListView();
					}
					UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
					fontSetting.Dispose();
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Removes the entry at the selected row's Tag index, with a bounds check. Rebuilding
		/// renumbers the Tags so later entries stay reachable. Adding is re-enabled while the view
		/// is below maxList.
		/// </summary>
		private void DeleteAddFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				ListView.SelectedListViewItemCollection slvic = AddFontFormListView.SelectedItems;

				if (slvic.Count == 1) {
					int pos = (int)slvic[0].Tag;
					if (pos < fdInfo.DevFontInfoList2.Count) {
						fdInfo.DevFontInfoList2.RemoveAt(pos);
					} else {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceWarning,
							"[MainForm.DeleteAddFontFormListButtonClick] Index is not range. index : " + pos);
					}
					InitializeAddCollectivelyModeAddFontFormListView();
					UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
					if (AddFontFormListView.Items.Count < maxList) {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							"[MainForm.DeleteAddFontFormListButtonClick] Not Max. registed font...");
						AddFontFormListButton.Enabled = true;
					}
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Import returns 1 on success, and the second argument is false for the add queue.
		/// Imported entries are appended after the existing queue, and a confirmation is shown; any
		/// other result shows an error and leaves the queue unchanged.
		/// </summary>
		private void ImportAddFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				OpenFileDialog openFileDialog = new OpenFileDialog();
				openFileDialog.Title = FdResource.GetString("TeldaDor_String_FFListImportTitle200");
				openFileDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");

				if (openFileDialog.ShowDialog() == DialogResult.OK) {
					ArrayList devFontInfoList2 = new ArrayList();
					FdFontFormDataIO fdFontFormDataIO = new FdFontFormDataIO();
					if (fdFontFormDataIO.Import(openFileDialog.FileName, false, ref devFontInfoList2) != 1) {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							"[MainForm.ImportAddFontFormListButtonClick] Import");
						MessageBox.Show( FdResource.GetString("TeldaDor_String_ImportErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						return;
					} else {
						foreach (FdDevFontInfo fdDevFontInfo in devFontInfoList2) {
							fdInfo.DevFontInfoList2.Add(fdDevFontInfo);
						}
						MessageBox.Show( FdResource.GetString("TeldaDor_String_ImportErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.None);
					}
					InitializeAddCollectivelyModeAddFontFormListView();
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
				openFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Exports the whole DevFontInfoList2, including entries not in the Adding state. Export
		/// returns 1 on success. An existing file is replaced only after the user answers Yes.
		/// </summary>
		private void ExportAddFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				SaveFileDialog saveFileDialog = new SaveFileDialog();
				saveFileDialog.Title = FdResource.GetString("TeldaDor_String_FFListExmportTitle200");
				saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");
				saveFileDialog.OverwritePrompt = false;

				if (saveFileDialog.ShowDialog() == DialogResult.OK) {

					if (File.Exists(saveFileDialog.FileName) == true) {
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"), 
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo, 
							MessageBoxIcon.Warning) == DialogResult.No) {
							return;
						}
					}

					FdFontFormDataIO fdFontFormDataIO = new FdFontFormDataIO();
					if (fdFontFormDataIO.Export(saveFileDialog.FileName, fdInfo.DevFontInfoList2) != 1) {
						MessageBox.Show( FdResource.GetString("TeldaDor_String_ExportErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							"[MainForm.ExportAddFontFormListButtonClick] Export");
						return;
					}
					MessageBox.Show( FdResource.GetString("TeldaDor_String_ExportErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.None);
				}
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
				saveFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Builds the detail block appended to delete-tab messages: PDL, type, storage, name and
		/// ID, one per line after a blank line. Unknown values print "-", and the ID is the
		/// absolute value for PCL5 only.
		/// </summary>
		private string GetDelErrorFontInfo(FdDevFontInfo devFontInfo) {
			string errorMsg = "\n\n";
			errorMsg += FdResource.GetString("TeldaDor_String_MNFontLVHeader01") + " : ";
			if (devFontInfo.PdlType == FdPdlType.PCL5) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNPCL");
			} else if (devFontInfo.PdlType == FdPdlType.PS) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNPostScript");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_MNFontLVHeader02") + " : ";
			if (devFontInfo.FileType == FdFileType.Font) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNFont");
			} else if (devFontInfo.FileType == FdFileType.Macro) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNForm");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_MNFontLVHeader03") + " : ";
			if (devFontInfo.Source == FdSource.Hdd) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNHDD");
			} else if (devFontInfo.Source == FdSource.Ram) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNRAM");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_MNFontLVHeader05") + " : "; 
			if ((devFontInfo.Name == null) || (devFontInfo.Name == "")) {
				errorMsg += "-";
			} else {
				errorMsg += devFontInfo.Name;
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_MNFontLVHeader06") + " : ";
			if (devFontInfo.PdlType == FdPdlType.PCL5) {
				errorMsg += Convert.ToString(Math.Abs(devFontInfo.Id));
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			return errorMsg;
		}
		/// <summary>
		/// Same detail block for add-tab messages, ordered like the add queue columns: PDL, type,
		/// name, ID, destination.
		/// </summary>
		private string GetAddErrorFontInfo(FdDevFontInfo devFontInfo) {
			string errorMsg = "\n\n";
			errorMsg += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01") + " : ";
			if (devFontInfo.PdlType == FdPdlType.PCL5) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNPCL");
			} else if (devFontInfo.PdlType == FdPdlType.PS) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNPostScript");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02") + " : ";
			if (devFontInfo.FileType == FdFileType.Font) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNFont");
			} else if (devFontInfo.FileType == FdFileType.Macro) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNForm");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03") + " : ";
			if ((devFontInfo.Name == null) || (devFontInfo.Name == "")) {
				errorMsg += "-";
			} else {
				errorMsg += devFontInfo.Name;
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04") + " : ";
			if (devFontInfo.PdlType == FdPdlType.PCL5) {
				errorMsg += Convert.ToString(Math.Abs(devFontInfo.Id));
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			errorMsg += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05") + " : ";
			if (devFontInfo.Source == FdSource.Hdd) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNHDD");
			} else if (devFontInfo.Source == FdSource.Ram) {
				errorMsg += FdResource.GetString("TeldaDor_String_MNRAM");
			} else {
				errorMsg += "-";
			}
			errorMsg += "\n";
			return errorMsg;
		}
		/// <summary>
		/// Runs a collective add in three phases. First every Adding entry is validated, stopping
		/// at the first problem. Next, each checked device is verified with ConfirmDevice. After
		/// the user confirms, an AddFonts job runs once for each marked device. A cancelled job
		/// stops the remaining devices, and collected errors are listed at the end.
		/// </summary>
		private void AddFontFormCollectButtonClick(object sender, System.EventArgs e) {
			try {
				foreach (FdDevFontInfo fdDevFontInfo in fdInfo.DevFontInfoList2) {
					if (fdDevFontInfo.ExecFlags == FdExecFlags.Adding) {
						KMFnt2Data.Fnt2Data fontAnalysys;

						// Check file name
						if (File.Exists(fdDevFontInfo.Name) == false) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg2") + GetAddErrorFontInfo(fdDevFontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
							return;
						}

						// The expected file format follows from PDL and file type. Fnt2Data then
						// checks that the file content really has that format.
						fontAnalysys = new KMFnt2Data.Fnt2Data();
						KMFnt2Data.eFileFormat eFF = FdComFunc.GetFileFormat(fdDevFontInfo.PdlType, fdDevFontInfo.FileType);

						// Check file format and PDL
						if (fontAnalysys.IsFileFormat(fdDevFontInfo.Name, eFF) == false) {
							// The message names the expected format. The default case covers an
							// unknown PDL or type, and the prefix names the field at fault: PDL is
							// checked first, then file type.
							switch (eFF) {
								case KMFnt2Data.eFileFormat.PCL5fontPxl :
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg5") + GetAddErrorFontInfo(fdDevFontInfo), 
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;
								case KMFnt2Data.eFileFormat.PCL5fontScl :
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg6") + GetAddErrorFontInfo(fdDevFontInfo), 
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;
								case KMFnt2Data.eFileFormat.PCL5macro :
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg7") + GetAddErrorFontInfo(fdDevFontInfo), 
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;
								case KMFnt2Data.eFileFormat.PostscriptForm :
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg8") + GetAddErrorFontInfo(fdDevFontInfo), 
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;
								// The trace text names FontSettingForm even though it runs in this
								// handler.
								default :
									String sPdlType = "";
									if (fdDevFontInfo.PdlType == FdPdlType.Unknown) {
										sPdlType = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01");
									} else if (fdDevFontInfo.FileType == FdFileType.Unknown) {
										sPdlType = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02");
									}
									MessageBox.Show(sPdlType + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetAddErrorFontInfo(fdDevFontInfo), 
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
									System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
										"[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat : " + eFF);
									break;
							}
							return;
						}

						// Check ID area
						if (fdDevFontInfo.PdlType == FdPdlType.PCL5) {
							// PCL IDs are compared as absolute values and must lie within 0 to
							// 32767. Math.Abs of int.MinValue throws OverflowException, which the
							// outer catch logs, ending the handler.
							int nId = Math.Abs(fdDevFontInfo.Id);
							if ((nId < 0) || (32767 < nId)) {
								MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100") + GetAddErrorFontInfo(fdDevFontInfo),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"), 
									MessageBoxButtons.OK, 
									MessageBoxIcon.Error);
								return;
							}

							// Check Exits ID flash
							if (fdInfo.ExistLstFontID(nId, fdDevFontInfo.FileType, false)) {
								MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg2") + GetAddErrorFontInfo(fdDevFontInfo), 
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
								return;
							}
						}

						// Check Destination
						if ( fdDevFontInfo.Source == FdSource.Unknown ) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg3") + GetAddErrorFontInfo(fdDevFontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
					}
				}

				// Clears the target mark 256 on every device so only devices confirmed in this run
				// are processed.
				foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList) {
					fdDevInfo.Attribute &= ~FDDBG_SDK_SENDJOB_DUMMY;
				}
				// Every queue entry is reset to Adding, including entries a previous run may have
				// changed, so each run sends the whole queue.
				foreach (FdDevFontInfo fdDevFontInfoList2 in fdInfo.DevFontInfoList2) {
					fdDevFontInfoList2.ExecFlags = FdExecFlags.Adding;
				}

				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);

				ArrayList ID = new ArrayList();
				bool found = false;
				// Tag maps each checked row back to its DevInfoList index. ConfirmDevice returns 1
				// when the device is usable, 0 when it failed but the batch continues, and -1 when
				// the user chose to stop.
				foreach (ListViewItem lvic in AddFontFormRegDeviceListView.CheckedItems) {
					// Check SDK Error.
					int iposi = System.Convert.ToInt32(lvic.Tag) ;
					FdDevInfo fdDevInfo;
					fdDevInfo = (FdDevInfo)fdInfo.DevInfoList[iposi];
					int err1;
					err1 = ConfirmDevice(ref fdDevInfo);
					fdInfo.DevInfoList[iposi] = fdDevInfo;
					// A usable device gets mark 256 (target) and 128u; a failed one loses 256; -1
					// ends the handler with no job run.
					if (1 == err1) {	/// 0:non-error,1:Got MFP Logout,-1:Got error
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= FDDBG_SDK_SENDJOB_DUMMY;
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= 128u;
						found = true;
					} else if (0 == err1) {
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute &= ~FDDBG_SDK_SENDJOB_DUMMY;
					} else {
						return;
					}
				}
				// If no checked device passed, nothing is sent and no message is shown.
				if (!found){
					return;
				}
        	    bool bQuitFlg = false;
        	    ConfirmAddFontForm2 confirmAddFontForm = new ConfirmAddFontForm2(fdInfo);

                // The jobs run only if the confirmation dialog returns OK; otherwise the else
                // branch clears bit 2u on all devices.
                bQuitFlg = (confirmAddFontForm.ShowDialog() == DialogResult.OK) ? true : false;
                if (bQuitFlg) {
					isExistError = false;
					errDetailList = new FdErrorDetailsJobCollection();
					// Targets are devices with 2u or 256. Bit 2u stays set while that device's job
					// runs and is cleared after it succeeds.
					foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList) {
						if ((fdDevInfo.Attribute & 2u) != 0
							|| (fdDevInfo.Attribute & FDDBG_SDK_SENDJOB_DUMMY) != 0)  {
							fdDevInfo.Attribute |= 2u;
							DialogResult result = DialogResult.None;
							System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
								"[AddFontForm.AddFontFormCollectButtonClick] Add fonts/forms to device...");

							bool bSdkBusy = false;
							// Polls the SDK worker up to three times with one-second sleeps
							// between polls. Trace: at i=3 it is busy and sleeps, at i=2 busy and
							// sleeps, at i=1 it checks once more and stops. The total wait is
							// about two seconds.
							for (int i = 3; 0 < i; i--) {
								bSdkBusy = OpenAPISDKIFForm.IsThreadAlive();
								if (!bSdkBusy || (1 >= i)){
									break;
								}
								Thread.Sleep(1000) ;
							}

							if (bSdkBusy == true) {
								System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
									"[AddFontForm.AddFontFormCollectButtonClick] Running the other thread.");
								MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg19") 
									+ "\n\n" + FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " + 
									fdInfo.GetCurConDevInfo().RegDevName,
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
								result = DialogResult.Cancel;
							} else {
								OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm(
									fdInfo, FdSDKIF.eOpenAPISDKIFKind.AddFonts);

								// Each job form gets the handler, so errors from every device
								// collect in one errDetailList.
								openAPISDKIFForm.ErrorJobEvent += new OpenAPISDKIFForm.ErrorJobToDeviceDelegete(errorJobToDeivceHandler);
								result = openAPISDKIFForm.ShowDialog();
								openAPISDKIFForm.Dispose();
							}

							// A cancelled or busy job clears 2u on all devices and stops the loop,
							// so later devices get no job.
							if (result == DialogResult.Cancel) {
								System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceWarning,
									"[AddFontForm.AddFontFormCollectButtonClick] Cancel to add font/form.");
								foreach (FdDevInfo fdDevInfo2 in fdInfo.DevInfoList) {
									if ((fdDevInfo2.Attribute & 2u) != 0) {
										fdDevInfo2.Attribute &= ~2u;
									}
								}
								break;
							} else {
								System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
									"[AddFontForm.AddFontFormCollectButtonClick] Success to add font/form.");
								// Change Dialog Result to OK. We will retrieve device infomation when form dialog closed.
								DialogResult = DialogResult.OK;
								fdDevInfo.Attribute &= ~2u;
							}
						}
					}
					// The error list opens only if some job reported an error; it is disposed in
					// finally even if showing it throws.
					if (isExistError) {
						ErrorJobListForm form = new ErrorJobListForm();

						form.ErrorCollection = errDetailList;
						
						try {
							form.ShowDialog(this);
						} 
						finally {
							form.Dispose();
							form = null;
						}
					}
				} else {
					foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList) {
						if ((fdDevInfo.Attribute & 2u) != 0) {
							fdDevInfo.Attribute &= ~2u;
						}
					}
				}
				confirmAddFontForm.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Called during a job through ErrorJobEvent; errDetailList must already exist, since it is
		/// created before the device loop.
		/// </summary>
		private void errorJobToDeivceHandler( object sender, ErrorJobToDeviceEventArgs e )
		{
			isExistError = true;
			errDetailList.Add(e.Detail);
		}
		/// <summary>
		/// Refreshes the buttons, flips the device-list sort toggle, and sorts with a new comparer
		/// for the clicked column.
		/// </summary>
		private void AddFontFormRegDeviceListViewColumnClick(object sender, ColumnClickEventArgs e) {
			try {
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
				AddCollectivelyDeviceListClickColumn = (AddCollectivelyDeviceListClickColumn == e.Column) ? -1 : e.Column;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.AddFontFormRegDeviceListViewColumnClick] e.Column : " + e.Column);
				AddFontFormRegDeviceListView.ListViewItemSorter = new AddFontFormRegDeviceListViewItemComparer(e.Column);
				AddFontFormRegDeviceListView.Sort();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Same toggle-and-sort for the add queue view, after a button refresh.
		/// </summary>
		private void AddFontFormListViewColumnClick(object sender, ColumnClickEventArgs e) {
			try {
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
				AddCollectivelyFontListClickColumn = (AddCollectivelyFontListClickColumn == e.Column) ? -1 : e.Column;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.AddFontFormListViewColumnClick] e.Column : " + e.Column);
				AddFontFormListView.ListViewItemSorter = new AddFontFormListViewItemComparer(e.Column);
				AddFontFormListView.Sort();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void AddFontFormRegDeviceListViewSelectedIndexChanged(object sender, System.EventArgs e) {
			try {
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void AddFontFormListViewSelectedInedexChanged(object sender, System.EventArgs e) {
			try {
				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Checks every device, then passes On with bCheckFont false. A device therefore counts as
		/// checked, and the delete button depends on whether any font is checked.
		/// </summary>
		private void SelectAllDelDeviceListButtonClick(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<DeleteFontFormRegDeviceListView.Items.Count; i++) {
					DeleteFontFormRegDeviceListView.Items[i].Checked = true;
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.On, false, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Unchecks every device and passes Off, which forces the delete button off.
		/// </summary>
		private void ClearAllDelDeviceListButtonClick(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<DeleteFontFormRegDeviceListView.Items.Count; i++) {
					DeleteFontFormRegDeviceListView.Items[i].Checked = false;
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Off, false, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Reads a device's fonts into the delete tab. The device picked in GetDeviceInfoForm is
		/// looked up by IP. If it is missing or flagged laDelete, a new entry named after the model
		/// is appended with bits 1u and 2u; otherwise the existing entry is used. Then it connects,
		/// logs in, runs GetFonts and logs out. On success it saves the device list and rebuilds
		/// the font list from DevFontInfoList3.
		/// </summary>
		private void RetrieveDeviceButtonClick(object sender, System.EventArgs e) {
			try {
				bool bResult = false;
				GetDeviceInfoForm deviceDevInfo = new GetDeviceInfoForm(fdInfo);
				bResult = (deviceDevInfo.ShowDialog() == DialogResult.OK) ? true : false;
				if (bResult) {
					fdInfo.ClearCurConDevInfo();
					int iposi = deviceDevInfo.Index;

					FdDevInfo testhost = (FdDevInfo)fdInfo.DevInfoList[iposi];
					testhost.Attribute |= 2u;

					// The lookup finds an existing entry with the same IP; the picked entry then
					// hands bit 2u over to that entry.
					FdDevInfo testdDev = fdInfo.GetDevInfoWithIpAddress(testhost.IpAddress, true);
					
					if ( (testdDev == null) 
						|| 
						((testdDev.Attribute & (uint)FdDevInfo.eAttribute.laDelete) != 0) 
						) 
					{
						FdDevInfo fdinfo = new FdDevInfo();
						fdinfo.ModelName = testhost.ModelName;
						fdinfo.RegDevName = testhost.ModelName;
						fdinfo.IpAddress = testhost.IpAddress;
						fdinfo.MacAddress = testhost.MacAddress;
						fdinfo.Attribute = 1u | 2u;
						testhost.Attribute &= ~2u;
						fdInfo.DevInfoList.Add(fdinfo);
						testhost = fdinfo;
					} else {	/// ((testdDev != null) && (devinfo Check OK))
						testhost.Attribute &= ~2u;
						testdDev.Attribute |= 2u;
						testhost = testdDev;
					}

					/// Open Connection.....
					OpenAPISDKIFForm waitForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
					waitForm.Show();
					waitForm.Update();

					bool bAllFlg = false;
					// The progress bits 512 and 1024 are written to the entry at the picked index,
					// which may differ from testhost.
					if (!DevConnect(fdInfo.cls_lSDKv2,testhost,false,ref bAllFlg)) {
						waitForm.Close();
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						goto EndProc;
					}
					
					((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= FDDBG_SDK_SDK_SEARCH_DUMMY;

					bAllFlg = false;
					if (!DevLogin(fdInfo.cls_lSDKv2,testhost,false,ref bAllFlg)) {
						FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
						waitForm.Close();
						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						goto EndProc;
					}

					((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= FDDBG_SDK_SDK_CONNECT_DUMMY;
					waitForm.Close();

					DialogResult result = DialogResult.None;

					if (OpenAPISDKIFForm.IsThreadAlive() == true) {
						result = DialogResult.Cancel;
					} else {
						OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm( fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetFonts );
						result = openAPISDKIFForm.ShowDialog();
						openAPISDKIFForm.Dispose();
					}

					// Cancel or busy closes the session fully and reports an error; the font list
					// is left as it was.
					if (result == DialogResult.Cancel) {
						if (testhost.IsProductModeMirage3rd()) {
							FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
							FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
						} else {
							FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
							FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
						}

						MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					} else {
						// Device Logout
						if (testhost.IsProductModeMirage3rd()) {
							FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
						} else {
							FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
						}

						fdInfo.ClearRegDevInfoDEL();
						fdInfo.DevInfoListToBinData();
						fdInfo.BinData.SetFdDataToBinRegistryKey();
						fdInfo.ClearCurConDevInfo();
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= 128u;

						InitializeDelCollectivelyModeDelFontFormListView();
						UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);

						return ;
					}
				// Connect or login failure: the current device is dropped and the buttons
				// refreshed, leaving the font list unchanged.
				EndProc:
					fdInfo.ClearCurConDevInfo();
					UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
					
					return ;
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Import for the delete tab: the second argument is true. Deleting and Deleted flags are
		/// cleared and Import is set, so DeleteFontFormCollectButtobuttonClick validates these
		/// entries before use.
		/// </summary>
		private void ImportDelFontFormListButtonClick(object sender, System.EventArgs e) {
			try {
				OpenFileDialog openFileDialog = new OpenFileDialog();
				openFileDialog.Title = FdResource.GetString("TeldaDor_String_FFListImportTitle200");
				openFileDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");

				if (openFileDialog.ShowDialog() == DialogResult.OK) {
					ArrayList devFontInfoList3 = new ArrayList();
					FdFontFormDataIO fdFontFormDataIO = new FdFontFormDataIO();
					if (fdFontFormDataIO.Import(openFileDialog.FileName, true, ref devFontInfoList3) != 1) {
						System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
							"[MainForm.ImportDelFontFormListButtonClick] Import");
						MessageBox.Show( FdResource.GetString("TeldaDor_String_ImportErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
						return;
					} else {
						foreach (FdDevFontInfo fdDevFontInfo in devFontInfoList3) {
							fdDevFontInfo.ExecFlags &= ~(FdExecFlags.Deleting | FdExecFlags.Deleted);
							fdDevFontInfo.ExecFlags |= FdExecFlags.Import;
							fdInfo.DevFontInfoList3.Add(fdDevFontInfo);
						}
						MessageBox.Show( FdResource.GetString("TeldaDor_String_ImportErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.None);
					}
					InitializeDelCollectivelyModeDelFontFormListView();
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
				openFileDialog.Dispose();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Runs a collective delete. Deleting is cleared on all candidates, then the checked rows
		/// are validated and marked Deleting. Devices are confirmed as in the add flow, and after
		/// confirmation a DeleteFonts job runs for each marked device. A cancel clears the Deleting
		/// marks and stops the remaining devices.
		/// </summary>
		private void DeleteFontFormCollectButtobuttonClick(object sender, System.EventArgs e) {
			try {
				/* *********************************
				 * Check Font Settings
				 * *********************************/
				ArrayList IDArrayList = new ArrayList();
				foreach (FdDevFontInfo fontinfo in fdInfo.DevFontInfoList3) {
					// The cast keeps the enum type for the complemented value, so only the
					// Deleting bit is cleared.
					fontinfo.ExecFlags &= (FdExecFlags)~FdExecFlags.Deleting;
				}

                int iposi ;
				/* *********************************
				 * Set Check ID
				 * *********************************/
				ListView.CheckedListViewItemCollection clvic = DeleteFontFormListView.CheckedItems;
				foreach (ListViewItem lvic in clvic) {
					iposi = (int)lvic.Tag;
					FdDevFontInfo fontInfo = (FdDevFontInfo)fdInfo.DevFontInfoList3[iposi];
					// Only entries imported from a file are validated; entries read from a device
					// are trusted as they are.
					if ((fontInfo.ExecFlags & FdExecFlags.Import) != 0)  {
						/*-------------------------------------------
						 * SA Code Analysys : CWE-476 : CWE-170
						 * ------------------------------------------*/
						if (((fontInfo.PdlType == FdPdlType.PS) && ( fontInfo.Name == null )) 
							|| ((fontInfo.PdlType == FdPdlType.PS) && ( fontInfo.Name == "" ))) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_MNFontLVHeader05") + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetDelErrorFontInfo(fontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
							return;
						}
						if (fontInfo.PdlType == FdPdlType.Unknown) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_MNFontLVHeader01") + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetDelErrorFontInfo(fontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
							System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
								"[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat ");
							return;
						}
						if (fontInfo.FileType == FdFileType.Unknown) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_MNFontLVHeader02") + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetDelErrorFontInfo(fontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
							System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
								"[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat ");
							return;
						}
						if (fontInfo.PdlType == FdPdlType.PCL5) {
							// Exit Same Base-ID
							int tSbid = Math.Abs(fontInfo.Id);
							foreach (int tID in IDArrayList) {
								if (tID == tSbid) {
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100") + GetDelErrorFontInfo(fontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"), 
										MessageBoxButtons.OK, 
										MessageBoxIcon.Error);
									return;
								}
							}
							// Add Base-ID
							IDArrayList.Add(tSbid);

							// The range check runs after the ID is recorded; either failure shows
							// the same message and ends the handler.
							if ((tSbid < 0) || (32767 < tSbid)) {
								MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100") + GetDelErrorFontInfo(fontInfo),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"), 
									MessageBoxButtons.OK, 
									MessageBoxIcon.Error);
								return;
							}
						}
						if ( fontInfo.Source == FdSource.Unknown ) {
							MessageBox.Show(FdResource.GetString("TeldaDor_String_MNFontLVHeader03") + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetDelErrorFontInfo(fontInfo), 
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
					}
					fontInfo.ExecFlags |= FdExecFlags.Deleting;
				}

				// Clears 2u and the target mark 256 on every device before this run's
				// confirmation.
				foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList) {
					fdDevInfo.Attribute &= ~2u;
					fdDevInfo.Attribute &= ~FDDBG_SDK_SENDJOB_DUMMY;
				}

				UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);

				/* *********************************
				 * Set Check 2
				 * *********************************/
				ArrayList ID = new ArrayList();
				bool found = false;
				// Same per-device confirmation as the add flow: 1 marks a target, 0 skips the
				// device, -1 ends the handler.
				foreach (ListViewItem lvic in DeleteFontFormRegDeviceListView.CheckedItems) {
					iposi = System.Convert.ToInt32(lvic.Tag) ;
					FdDevInfo fdDevInfo;
					fdDevInfo = (FdDevInfo)fdInfo.DevInfoList[iposi];
					int err1;
					err1 = ConfirmDevice(ref fdDevInfo);
					fdInfo.DevInfoList[iposi] = fdDevInfo;
					if (1 == err1) {	/// 0:non-error,1:Got MFP Logout,-1:Got error
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= FDDBG_SDK_SENDJOB_DUMMY;
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute |= 128u;
						found = true;
					} else if (0 == err1) {
						((FdDevInfo)fdInfo.DevInfoList[iposi]).Attribute &= ~FDDBG_SDK_SENDJOB_DUMMY;
					} else {
						return;
					}
				}
				if (!found){
					return;
				}

				bool bQuitFlg = false;
				ConfirmDeleteFontForm2 confirmDeleteFontForm = new ConfirmDeleteFontForm2(fdInfo);
				bQuitFlg = (confirmDeleteFontForm.ShowDialog() == DialogResult.OK) ? true : false;
				if (bQuitFlg) {
					isExistError = false;
					errDetailList = new FdErrorDetailsJobCollection();
					foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList) {

						if ((fdDevInfo.Attribute & 2u) != 0
							|| (fdDevInfo.Attribute & FDDBG_SDK_SENDJOB_DUMMY) != 0)  {
							fdDevInfo.Attribute |= 2u;

							DialogResult result = DialogResult.None;

							// Same bounded poll of the SDK worker as the add flow, up to three
							// checks with sleeps between.
							bool bSdkBusy = false;
							for (int i = 3; 0 < i; i--) {
								bSdkBusy = OpenAPISDKIFForm.IsThreadAlive();
								if (!bSdkBusy || (1 >= i)){
									break;
								}
								Thread.Sleep(1000) ;			// Wait 3sec
							}

							if (bSdkBusy == true) {
								MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg20") 
									+ "\n\n" + FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " + 
									fdDevInfo.RegDevName
									,FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
								result = DialogResult.Cancel;
							} else {
								OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.DeleteFonts);
								openAPISDKIFForm.ErrorJobEvent += new OpenAPISDKIFForm.ErrorJobToDeviceDelegete(errorJobToDeivceHandler);
								result = openAPISDKIFForm.ShowDialog();
								openAPISDKIFForm.Dispose();
							}

							if (result == DialogResult.Cancel) {
								System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceWarning,
									"[MainForm.DeleteFontFormCollectButtobuttonClick] Cancel to delete font/form.");
								// A cancel clears the Deleting marks through ClearDeletingFont,
								// clears 2u on all devices, and stops the loop.
								fdInfo.ClearDeletingFont();
								foreach (FdDevInfo fdDevInfo2 in fdInfo.DevInfoList) {
									if ((fdDevInfo2.Attribute & 2u) != 0) {
										fdDevInfo2.Attribute &= ~2u;
									}
								}
								break;
							} else {
								System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
									"[MainForm.DeleteFontFormCollectButtobuttonClick] Success to delete font/form.");
								// Change Dialog Result to OK. We will retrieve device infomation when form dialog closed.
								DialogResult = DialogResult.OK;
								fdDevInfo.Attribute &= ~2u;
							}
						}
					}
					// Shown in delete mode (IsAddOperate false) only when some job reported an
					// error.
					if (isExistError) {
						ErrorJobListForm form = new ErrorJobListForm();
						form.IsAddOperate = false;

						form.ErrorCollection = errDetailList;
						
						try {
							form.ShowDialog();
						} 
						finally {
							form.Dispose();
							form = null;
						}
					}
				}
				confirmDeleteFontForm.Dispose();
			}
			catch {
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceError,
					"[DeleteFontForm.DeleteFontFormCollectButtobuttonClick] Exception");
			}
		}
		/// <summary>
		/// Refreshes the buttons, then toggles and sorts the delete-tab device list by the clicked
		/// column.
		/// </summary>
		private void DeleteFontFormRegDeviceListViewColumnClick(object sender, ColumnClickEventArgs e) {
			try {
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, true);
				DeleteCollectivelyDeviceListClickColumn = (DeleteCollectivelyDeviceListClickColumn == e.Column) ? -1 : e.Column;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.DeleteFontFormRegDeviceListViewColumnClick] e.Column : " + e.Column);
				DeleteFontFormRegDeviceListView.ListViewItemSorter = new DeleteFontFormRegDeviceListViewItemComparer(e.Column);
				DeleteFontFormRegDeviceListView.Sort();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// Same toggle-and-sort for the delete-tab font list.
		/// </summary>
		private void DeleteFontFormListViewColumnClick(object sender, ColumnClickEventArgs e) {
			try {
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
				DeleteCollectivelyFontListClickColumn = (DeleteCollectivelyFontListClickColumn == e.Column) ? -1 : e.Column;
				System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
					"[MainForm.DeleteFontFormListViewColumnClick] e.Column : " + e.Column);
				DeleteFontFormListView.ListViewItemSorter = new DeleteFontFormListViewItemComparer(e.Column);
				DeleteFontFormListView.Sort();
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void DeleteFontFormRegDeviceListViewSelectedIndexChanged(object sender, System.EventArgs e) {
			try {
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, true);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		private void DeleteFontFormListViewSelectedIndexChnaged(object sender, System.EventArgs e) {
			try {
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// KeyPreview lets the form see keys before its controls; Escape is only traced and nothing
		/// else happens.
		/// </summary>
		private void MainFormKeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
			try {
				if (e.KeyCode == Keys.Escape) {
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						"[MainForm.MainFormKeyDown] Press ESC key.");
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}

		}
		/// <summary>
		/// Builds the title for single-device mode: title text, then the model name and IP address.
		/// The model name is split on single spaces, and whole words matching the listed trim words
		/// case-insensitively are dropped. Example: "ACME Generic 500" shows as "ACME 500". With no
		/// device, or in another mode, only the title text is used.
		/// </summary>
		private void SetMainFormTitle() {
			try {
				FdDevInfo curInfo = fdInfo.GetCurConDevInfo();

				if (MainForm.startupMode == MainForm.StartupMode.AddDelete && curInfo != null) {
					// HST Limited long name
					string[] SBTrimCand = { "konica", "minolta", "bizhub", "generic" };

					string[] ss;
					// A null model name makes Split throw inside the try, so the title keeps its
					// previous text.
					string modelInit = curInfo.ModelName;
					string separator = " ";
					char[] separators = separator.ToCharArray();
					string[] model = null;
					string m = null;

					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						"[MainForm.SetMainFormTitle] Model Name : " + modelInit);
					ss = modelInit.Split(separators);	/// Model Name Cut off

					foreach (string tss in ss) {
						string trimc = tss.ToLower();

						bool trimCheck = false;
						foreach (string trimtest in SBTrimCand) {
							if (trimtest == trimc) {
								trimCheck = true;
								break;
							}
						}
						if (!trimCheck) {
							if (m == null) {
								m = tss;
							} else {
								m = m + " " + tss;
							}
						}
					}

					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						string.Format("[MainForm.SetMainFormTitle] Showing Model Name : {0}, IP address : {1}", m, curInfo.IpAddress));
					// If every word was trimmed, m stays null and the model part of the title is
					// empty.
					this.Text = string.Format("{0} - ({1} : {2})", FdResource.GetString("TeldaDor_String_TITLEMessageBox"), m, curInfo.IpAddress);
				} else {
					this.Text = FdResource.GetString("TeldaDor_String_TITLEMessageBox");
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// CultureUI Check
		/// </summary>
		/// <param name="cultureUI">CultureUI</param>
		private static void CheckCultureUI(ref string cultureUI) {
			// Keeps a supported two-letter code unchanged. "def", a missing value or anything else
			// is replaced by the registry display language.
			try {
				// Only a lowered copy is compared, with an ordinal comparison. An accepted value
				// keeps its original casing, so "EN" stays "EN" while "pt" is replaced.
				string tcultureUI = (cultureUI ?? "def").ToLower();
				if (string.CompareOrdinal(tcultureUI, "ja") == 0
					|| string.CompareOrdinal(tcultureUI, "en") == 0
					|| string.CompareOrdinal(tcultureUI, "fr") == 0
					|| string.CompareOrdinal(tcultureUI, "de") == 0
					|| string.CompareOrdinal(tcultureUI, "it") == 0
					|| string.CompareOrdinal(tcultureUI, "es") == 0) {
					/// no changes (ex. ja, fr, de, it, en) 
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						"[MainForm.CheckCultureUI] Valid CultureUI : " + cultureUI);
				} else if (string.CompareOrdinal(tcultureUI, "def") == 0) {
					/// get relegistry display language. 
					cultureUI = FdRegIO.GetDisplayLang();
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						"[MainForm.CheckCultureUI] Change to default CultureUI : " + cultureUI);
				} else {
					/// get relegistry display language. 
					cultureUI = FdRegIO.GetDisplayLang();
					System.Diagnostics.Trace.WriteLineIf(MainForm.TrcSwitch.TraceInfo,
						"[MainForm.CheckCultureUI] Invalid CultureUI and change to default CultureUI :" + cultureUI);
				}
			} catch (Exception exp) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, exp.ToString());
			}
		}
		/// <summary>
		/// Keeps exactly one Mode menu item checked to match startupMode. The mode click handlers
		/// test those Checked values to avoid rebuilding the current mode.
		/// </summary>
		private void SetMenuItemSelectMode() {
			try {
				if (MainForm.startupMode == MainForm.StartupMode.AddDelete) {
					MenuItemAddDelete.Checked	= true;
					MenuItemAddCollect.Checked	= false;
					MenuItemDeleteCollect.Checked = false;
				
				} else if (MainForm.startupMode == MainForm.StartupMode.AddCollectively) {
					MenuItemAddDelete.Checked	= false;
					MenuItemAddCollect.Checked	= true;
					MenuItemDeleteCollect.Checked = false;
				} else {
					MenuItemAddDelete.Checked	= false;
					MenuItemAddCollect.Checked	= false;
					MenuItemDeleteCollect.Checked = true;
				}
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}



		/// <summary>
		/// Applies the shared form style from FdComFunc when the form loads.
		/// </summary>
		private void MainForm_Load(object sender, System.EventArgs e) {
			FdComFunc.InitFormStyle( this );
		}

		/// <summary>
		/// ItemCheck runs before the change, so a NewValue of 0 (Unchecked) with one checked item
		/// is the last check being removed (Off). Checked with none checked is the first check
		/// (On). Example: one device checked and the user unchecks it, so Off disables the run
		/// button.
		/// </summary>
		private void AddFontFormRegDeviceListView_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e) {
			try {
				CheckChange eCheckChange = MainForm.CheckChange.Normal;
				if ((e.NewValue == 0) && (AddFontFormRegDeviceListView.CheckedItems.Count==1)) {
					eCheckChange = MainForm.CheckChange.Off;
				} else if ((e.NewValue == CheckState.Checked) && (AddFontFormRegDeviceListView.CheckedItems.Count==0)) {
					eCheckChange = MainForm.CheckChange.On;
				}
				UpdateEnableControlAddCollectivelyModeTab(eCheckChange);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}
		#endregion

		#region New Div
		/// <summary>
		/// Verifies one device for a collective job and returns 1, 0 or -1. A device already
		/// carrying 128u returns 1 without contact. Otherwise it connects, logs in, runs
		/// CheckDevSettings and fully disconnects; success saves the list and returns 1. On failure
		/// the current device is cleared, and the result is -1 if the user chose to stop the batch,
		/// otherwise 0.
		/// </summary>
		private int ConfirmDevice(ref FdDevInfo fdDevInfo)
		{
			bool bAllflg = false;
			if ((fdDevInfo.Attribute & 128u) == 0) {
				/// no-dummy device
				fdDevInfo.Attribute |= 2u;

				OpenAPISDKIFForm waitForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
				waitForm.Show();
				waitForm.Update();
				// Each check builds and initialises a new SDK client and stores it in
				// fdInfo.cls_lSDKv2, replacing the previous one.
				fdInfo.cls_lSDKv2 = new DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3();
				fdInfo.cls_lSDKv2.Initialize();
				if (!DevConnect(fdInfo.cls_lSDKv2,fdDevInfo, false,ref bAllflg)) {
					waitForm.Close();
					MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					goto EndProc;
				}
				// Marks 512 and 1024 record connect and login on this device, as in Main.
				fdDevInfo.Attribute |= FDDBG_SDK_SDK_SEARCH_DUMMY;
				if (!DevLogin(fdInfo.cls_lSDKv2, fdDevInfo, false,ref bAllflg)) {
					FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
					waitForm.Close();
					MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					goto EndProc;
				}
				fdDevInfo.Attribute |= FDDBG_SDK_SDK_CONNECT_DUMMY;
				waitForm.Close();

				DialogResult result = DialogResult.None;

				if (OpenAPISDKIFForm.IsThreadAlive() == true) {
					result = DialogResult.Cancel;
				} else {
					OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm( fdInfo, FdSDKIF.eOpenAPISDKIFKind.CheckDevSettings );
					result = openAPISDKIFForm.ShowDialog();
					openAPISDKIFForm.Dispose();
				}

				// A busy worker or cancelled check closes the session with the client matching the
				// device type and reports an error.
				if (result == DialogResult.Cancel) {
					if (fdDevInfo.IsProductModeMirage3rd()) {
						FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
						FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
					} else {
						FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
						FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
					}
					MessageBox.Show( FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					goto EndProc;

				} else {
					// Device Logout
					if (fdDevInfo.IsProductModeMirage3rd()) {
						FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
						FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
					} else {
						FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
						FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
					}
					
					fdInfo.ClearRegDevInfoDEL();
					fdInfo.DevInfoListToBinData();
					fdInfo.BinData.SetFdDataToBinRegistryKey();
					fdDevInfo.Attribute &= ~2u;
				}
			}
			// Also reached directly for devices already marked 128u.
			DialogResult = DialogResult.OK;

			return 1;
			
		// Failure landing point shared by connect, login and check failures.
		EndProc:
			fdInfo.ClearCurConDevInfo();
			
			// bAllflg is set only when a password dialog was cancelled in a collective mode and
			// the user did not answer Yes.
			if (bAllflg) {
				return -1;
			} else {
				return 0;
			}
		}

		#endregion

		/// <summary>
		/// Checks every font row, then passes On with bCheckFont true, so a font counts as checked
		/// and the button depends on a checked device.
		/// </summary>
		private void SelectAllDelFontListButton_Click(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<DeleteFontFormListView.Items.Count; i++) {
					DeleteFontFormListView.Items[i].Checked = true;
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.On, true, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Unchecks every font row and passes Off, which forces the delete button off.
		/// </summary>
		private void ClearAllDelFontListButton_Click(object sender, System.EventArgs e) {
			try {
				for (int i=0; i<DeleteFontFormListView.Items.Count; i++) {
					DeleteFontFormListView.Items[i].Checked = false;
				}
				UpdateEnableControlDelCollectivelyModeTab(CheckChange.Off, true, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Same first-check and last-uncheck detection as the add tab, reported as a device-list
		/// event (bCheckFont false).
		/// </summary>
		private void DeleteFontFormRegDeviceListView_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e) {
			try {
				CheckChange eCheckChange = MainForm.CheckChange.Normal;
				if ((e.NewValue == 0) && (DeleteFontFormRegDeviceListView.CheckedItems.Count==1)) {
					eCheckChange = MainForm.CheckChange.Off;
				} else if ((e.NewValue == CheckState.Checked) && (DeleteFontFormRegDeviceListView.CheckedItems.Count==0)) {
					eCheckChange = MainForm.CheckChange.On;
				}
				UpdateEnableControlDelCollectivelyModeTab(eCheckChange, false, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Same detection for the font list, reported with bCheckFont true so the font side is
		/// treated as already checked.
		/// </summary>
		private void DeleteFontFormListView_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e) {
			try {
				CheckChange eCheckChange = MainForm.CheckChange.Normal;
				if ((e.NewValue == 0) && (DeleteFontFormListView.CheckedItems.Count==1)) {
					eCheckChange = MainForm.CheckChange.Off;
				} else if ((e.NewValue == CheckState.Checked) && (DeleteFontFormListView.CheckedItems.Count==0)) {
					eCheckChange = MainForm.CheckChange.On;
				}
				UpdateEnableControlDelCollectivelyModeTab(eCheckChange, true, false);
			}
			catch (Exception ex) {
				System.Diagnostics.Trace.WriteLineIf( MainForm.TrcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Forces a repaint of the device list when focus leaves it.
		/// </summary>
		private void DeleteFontFormRegDeviceListView_Leave(object sender, System.EventArgs e) {
			this.DeleteFontFormRegDeviceListView.Update();
		}

		/// <summary>
		/// Re-evaluates the delete-tab buttons whenever the font list gains focus.
		/// </summary>
		private void DeleteFontFormListView_Enter(object sender, System.EventArgs e) {
			UpdateEnableControlDelCollectivelyModeTab(CheckChange.Normal, false, false);
		}

		/// <summary>
		/// Re-evaluates the add-tab buttons whenever the device list gains focus.
		/// </summary>
		private void AddFontFormRegDeviceListView_Enter(object sender, System.EventArgs e) {
			UpdateEnableControlAddCollectivelyModeTab(CheckChange.Normal);
		}

		private void MenuItemFile_Click(object sender, System.EventArgs e) {
		
		}

		private void AddDeleteModeGroupBox_Enter(object sender, System.EventArgs e) {
		
		}

		private void DeleteCollectModeGroupBox_Enter(object sender, System.EventArgs e) {
		
		}

		private void DeviceNameTextBox_TextChanged(object sender, System.EventArgs e) {
		
		}

		private void DeleteCollectTabPage_Click(object sender, System.EventArgs e) {
		
		}

        #endregion
	}
}

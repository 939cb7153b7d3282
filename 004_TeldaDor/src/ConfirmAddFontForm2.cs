/*
 * Shows a fixed-size confirmation dialog with two lists: the fonts in an FdInfo that are marked
 * for adding, and the registered devices whose Attribute has bit 0x100 set. The constructor resets
 * the two static sort-state fields and fills both list views from the FdInfo. The Load handler
 * then applies localized text and tooltips, and after that the default font. Clicking a column
 * header in either list toggles that list's static sort-state field and sorts by that column. The
 * nested comparer reads that field during every comparison, so the field must be set before Sort
 * is called. The OK and Cancel buttons close the dialog through their DialogResult values.
 */
using System;
using System.Text;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Diagnostics;

namespace TeldaDor
{
/// <summary>
/// ConfirmAddFontForm2 の概要の説明です。
/// </summary>
public class ConfirmAddFontForm2 : System.Windows.Forms.Form
{
    private System.Windows.Forms.Button ConfirmAddFontCancelButton;
    private System.Windows.Forms.Button ConfirmAddFontOKButton;
    private System.Windows.Forms.ListView ConfirmAddFontListView;
    private System.Windows.Forms.Label ConfirmAddFontCommentLabel;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.ListView listView1;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.ToolTip toolTip1;
    //列クリックしたかのフラグ
    private static int DevClickColumn = -1;
    /// <summary>
    /// Sort state for the font list (ClickColumn) and the device list (DevClickColumn). -1 means
    /// descending; any other value is the last clicked column and means ascending. Because these
    /// fields are static, every instance of the form shares them, so the constructor resets them.
    /// </summary>
    private static int ClickColumn = -1;
    //-----------------------------------------------
    // trace switch
    private static  System.Diagnostics.TraceSwitch trcSwitch = MainForm.TrcSwitch;

    // コンストラクタ
    public ConfirmAddFontForm2(FdInfo fdInfo)
    {
        //
        // デザイナ サポートに必要です。
        //
        InitializeComponent();

        // An exception while filling the lists is only traced. The dialog still opens, possibly
        // with partly filled lists.
        try
        {
            // Clears the toggle left by an earlier dialog. With -1, the first header click stores
            // that column and sorts ascending, and a second click on the same column returns to -1
            // and sorts descending.
            DevClickColumn = -1;
            ClickColumn = -1;

            //フォーム初期化
            InitializeConfirmAddFontForm(fdInfo);

        }
        catch
        {
            Trace.WriteLineIf(trcSwitch.TraceError,
                "[ConfirmAddFontForm.ConfirmAddFontForm] Exception");
        }
    }

    /// <summary>
    /// 使用されているリソースに後処理を実行します。
    /// </summary>
    /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
    protected override void Dispose( bool disposing )
    {
        // The designer components, such as the tooltip, are released only on an explicit Dispose.
        // A finalizer call skips managed objects.
        if(disposing)
        {
            if (components != null) 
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
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfirmAddFontForm2));
        this.ConfirmAddFontCancelButton = new System.Windows.Forms.Button();
        this.ConfirmAddFontOKButton = new System.Windows.Forms.Button();
        this.ConfirmAddFontListView = new System.Windows.Forms.ListView();
        this.ConfirmAddFontCommentLabel = new System.Windows.Forms.Label();
        this.listView1 = new System.Windows.Forms.ListView();
        this.label1 = new System.Windows.Forms.Label();
        this.label2 = new System.Windows.Forms.Label();
        this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
        this.SuspendLayout();
        // 
        // ConfirmAddFontCancelButton
        // 
        resources.ApplyResources(this.ConfirmAddFontCancelButton, "ConfirmAddFontCancelButton");
        this.ConfirmAddFontCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.ConfirmAddFontCancelButton.Name = "ConfirmAddFontCancelButton";
        // 
        // ConfirmAddFontOKButton
        // 
        resources.ApplyResources(this.ConfirmAddFontOKButton, "ConfirmAddFontOKButton");
        this.ConfirmAddFontOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
        this.ConfirmAddFontOKButton.Name = "ConfirmAddFontOKButton";
        this.ConfirmAddFontOKButton.Click += new System.EventHandler(this.ConfirmAddFontOKButton_Click);
        // 
        // ConfirmAddFontListView
        // 
        this.ConfirmAddFontListView.FullRowSelect = true;
        this.ConfirmAddFontListView.GridLines = true;
        resources.ApplyResources(this.ConfirmAddFontListView, "ConfirmAddFontListView");
        this.ConfirmAddFontListView.Name = "ConfirmAddFontListView";
        this.ConfirmAddFontListView.UseCompatibleStateImageBehavior = false;
        this.ConfirmAddFontListView.View = System.Windows.Forms.View.Details;
        this.ConfirmAddFontListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.ConfirmAddFontListViewColumClick);
        // 
        // ConfirmAddFontCommentLabel
        // 
        resources.ApplyResources(this.ConfirmAddFontCommentLabel, "ConfirmAddFontCommentLabel");
        this.ConfirmAddFontCommentLabel.Name = "ConfirmAddFontCommentLabel";
        // 
        // listView1
        // 
        this.listView1.GridLines = true;
        resources.ApplyResources(this.listView1, "listView1");
        this.listView1.Name = "listView1";
        this.listView1.UseCompatibleStateImageBehavior = false;
        this.listView1.View = System.Windows.Forms.View.Details;
        this.listView1.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView1_ColumnClick);
        // 
        // label1
        // 
        resources.ApplyResources(this.label1, "label1");
        this.label1.Name = "label1";
        // 
        // label2
        // 
        resources.ApplyResources(this.label2, "label2");
        this.label2.Name = "label2";
        // 
        // ConfirmAddFontForm2
        //
        this.AcceptButton = this.ConfirmAddFontOKButton;
        resources.ApplyResources(this, "$this");
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.CancelButton = this.ConfirmAddFontCancelButton;
        this.Controls.Add(this.label2);
        this.Controls.Add(this.label1);
        this.Controls.Add(this.listView1);
        this.Controls.Add(this.ConfirmAddFontCancelButton);
        this.Controls.Add(this.ConfirmAddFontOKButton);
        this.Controls.Add(this.ConfirmAddFontListView);
        this.Controls.Add(this.ConfirmAddFontCommentLabel);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "ConfirmAddFontForm2";
        this.Load += new System.EventHandler(this.ConfirmAddFontForm2_Load);
        this.ResumeLayout(false);
    }
    #endregion

    private void InitializeConfirmAddFontForm(FdInfo fdInfo)
    {
        try
        {
            //リストビューのヘッダー
            String[] ConfirmAddFontVHeader = new String[] {
                FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01"),
                FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02"),
                FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03"),
                FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04"),
                FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05")
            };
            // Column widths in pixels, paired by index with the headers. The loop walks the header
            // array, so this array needs at least as many entries.
            int[] ConfirmAddFontVWidth = new int[] {
                60,
                60,
                120,
                60,
                60 };
            for (int i = 0; i < ConfirmAddFontVHeader.Length; i++)
            {
                ConfirmAddFontListView.Columns.Add(new ColumnHeader());
                ConfirmAddFontListView.Columns[i].Text = ConfirmAddFontVHeader[i];
                ConfirmAddFontListView.Columns[i].Width = ConfirmAddFontVWidth[i];
            }

            //リストビューの表示
            ListViewItem item;
            // Only entries whose ExecFlags is Adding become rows. Each row gets five cells in the
            // order added below: PDL type, file type, file name without its directory, ID and
            // source.
            foreach (FdDevFontInfo fontInfo in fdInfo.DevFontInfoList2)
            {
                if (fontInfo.ExecFlags == FdExecFlags.Adding)
                {
                    item = new ListViewItem();
                    item = ConfirmAddFontListView.Items.Add(
                        FdResource.GetPDLTypeToString(fontInfo.PdlType));
                    item.SubItems.Add(
                        FdResource.GetFileTypeToString(fontInfo.FileType));
                    item.SubItems.Add(
                        System.IO.Path.GetFileName(fontInfo.Name));
                    // PS fonts get a placeholder cell instead of an ID, so every row keeps five
                    // cells. The comparer treats rows as equal when the clicked column is beyond a
                    // row's cell count.
                    if (fontInfo.PdlType == FdPdlType.PS)
                    {
                        item.SubItems.Add(FdResource.GetListViewSpaceChar());
                    }
                    else
                    {
                        // A negative ID is shown as its absolute value, e.g. -12 is shown as "12".
                        // The cell holds text, so sorting this column orders IDs as strings, and
                        // "100" comes before "20".
                        int id = fontInfo.Id < 0 ? -fontInfo.Id : fontInfo.Id;
                        item.SubItems.Add(id.ToString());
                    }
                    item.SubItems.Add(
                        FdResource.GetSourceToString(fontInfo.Source));
                }
            }

            // 2010/07/27 欧文フォント名対応 >>>>>>>>>>>>>>>>>>
            //addfontで表示される機器のリスト
            listView1.Clear();
            // Device list headers: device name and address, with widths of 220 and 100 pixels.
            String[] DevHederString = new String[]{
                FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),      //"機器名"
                FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3")};      //"IPアドレス/ホスト名"

            int[] DevListHederSize = new int[]{
                 220,
                 100
            };
            for (int i = 0; i < DevHederString.Length; i++)
            {
                listView1.Columns.Add(new ColumnHeader());
                listView1.Columns[i].Text = DevHederString[i];
                listView1.Columns[i].Width = DevListHederSize[i];
            }

            //欧文フォント名対応
            for (int i = 0; i < fdInfo.DevInfoList.Count; i++)
            {
                // A device whose Attribute lacks bit 0x100 is skipped, so the device list can be
                // shorter than DevInfoList.
                FdDevInfo target = (FdDevInfo)fdInfo.DevInfoList[i];

                //欧文フォント対応機器でない場合表示しない
                if ((target.Attribute & 0x100) == 0)
                {
                    continue;
                }

                //1行の情報
                ListViewItem DeviceItem = new ListViewItem();
                DeviceItem = listView1.Items.Add(target.RegDevName);

                // The second cell shows DnsName when it is not null and falls back to IpAddress
                // otherwise. An empty DnsName is still shown.
                if (target.DnsName != null)
                {
                    DeviceItem.SubItems.Add(target.DnsName);
                }
                else
                {
                    DeviceItem.SubItems.Add(target.IpAddress);
                }
                
                // Tag keeps the index into fdInfo.DevInfoList. Row positions differ from that
                // index once devices are skipped or the list is sorted.
                DeviceItem.Tag = i;
            }
            // <<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

        }
        catch
        {
            Trace.WriteLineIf(trcSwitch.TraceError,
                "[ConfirmAddFontForm.InitializeConfirmAddFontForm] Exception");
        }
    }

    private void ConfirmAddFontListViewColumClick(
        object sender, System.Windows.Forms.ColumnClickEventArgs e)
    {
        try
        {
            // A second click on the same column sets -1 (descending); a click on any other column
            // stores it (ascending). This must run before Sort, because the comparer reads
            // ClickColumn while comparing.
            ClickColumn = (ClickColumn == e.Column) ? -1 : e.Column;
            Trace.WriteLineIf(trcSwitch.TraceInfo,
                "[ConfirmAddFontForm.ConfirmAddFontListViewColumClick] e.Column : "
                + e.Column);
            ConfirmAddFontListView.ListViewItemSorter =
                new ListViewItemComparer(e.Column);
            ConfirmAddFontListView.Sort();
        }
        catch
        {
            Trace.WriteLineIf(trcSwitch.TraceError,
                "[ConfirmAddFontForm.ConfirmAddFontListViewColumClick] Exception");
        }
    }

    /// <summary>
    /// Orders rows of ConfirmAddFontListView by the text of one cell with String.Compare, which is
    /// culture-sensitive. The result is negated for descending order when ClickColumn is -1. Rows
    /// lacking that column compare as equal. Any exception, such as an argument that is not a
    /// ListViewItem, is traced and also treated as equal.
    /// </summary>
    class ListViewItemComparer : IComparer
    {
        private int col;
        public ListViewItemComparer()
        {
            col = 0;
        }
        public ListViewItemComparer(int column)
        {
            col = column;
        }
        public int Compare(object x, object y)
        {
            try
            {
                if((col < ((ListViewItem)x).SubItems.Count) &&
                    (col < ((ListViewItem)y).SubItems.Count))
                {
                    if (ClickColumn == -1)
                    {
                        // Negating reverses the order: for "A" and "B", String.Compare returns a
                        // negative value, so the negated result places "B" first.
                        return -String.Compare(
                            ((ListViewItem)x).SubItems[col].Text,
                            ((ListViewItem)y).SubItems[col].Text);
                    }
                    else
                    {
                        return String.Compare(
                            ((ListViewItem)x).SubItems[col].Text,
                            ((ListViewItem)y).SubItems[col].Text);
                    }
                }
                else
                {
                    return 0;
                }
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError,
                    "[[ConfirmAddFontForm.ListViewItemComparer.Compare] Exception");
                return 0;
            }
        }
    }

    /// <summary>
    /// Same ordering rules as ListViewItemComparer, but for listView1 and driven by DevClickColumn.
    /// Its catch traces the full exception text.
    /// </summary>
    class DevListViewItemComparer : IComparer
    {
        private int col;
        public DevListViewItemComparer()
        {
            col = 0;
        }
        public DevListViewItemComparer(int column)
        {
            col = column;
        }
        public int Compare(object x, object y)
        {
            try
            {
        		if((col < ((ListViewItem)x).SubItems.Count) &&
                    (col < ((ListViewItem)y).SubItems.Count))
                {
                    if (DevClickColumn == -1)
                    {
                        return -String.Compare(
                            ((ListViewItem)x).SubItems[col].Text,
                            ((ListViewItem)y).SubItems[col].Text);
                    }
                    else
                    {
                        return String.Compare(
                            ((ListViewItem)x).SubItems[col].Text,
                            ((ListViewItem)y).SubItems[col].Text);
                    }
                }
                else
                {
                    return 0;
                }
            }
            catch(Exception exc)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exc.ToString());
                return 0;
            }
        }
    }

    /// <summary>
    /// Runs when the form first loads. It applies the localized title, control texts and tooltips
    /// first. InitFormStyle then replaces every control's font with the system default while
    /// keeping each control's style.
    /// </summary>
    private void ConfirmAddFontForm2_Load(object sender, System.EventArgs e)
    {
        this.myFormResourceSetting();

        FdComFunc.InitFormStyle(this);

    }

    private void ConfirmAddFontOKButton_Click(object sender, System.EventArgs e)
    {

    }


    //2010/07/27 欧文フォント名対応
    private void listView1_ColumnClick(
    object sender, System.Windows.Forms.ColumnClickEventArgs e)
    {
        try
        {
            // Same toggle as the font list uses, but on DevClickColumn, which
            // DevListViewItemComparer reads during Sort.
            DevClickColumn = (DevClickColumn == e.Column) ? -1 : e.Column;
            Trace.WriteLineIf(trcSwitch.TraceInfo,
                "[ConfirmAddFontForm.listView1] e.Column : "
                + e.Column);
            listView1.ListViewItemSorter = new DevListViewItemComparer(e.Column);
            listView1.Sort();
        }
        catch
        {
            Trace.WriteLineIf(trcSwitch.TraceError,
                "[ConfirmAddFontForm.listView1] Exception");
        }
    }

    /// <summary>
    /// 各フォームリソース設定
    /// </summary>
    private void myFormResourceSetting()
    {
        // Tooltip timings in milliseconds: a tip stays visible 5 s, appears after 1 s, and takes
        // 0.5 s to switch between controls. ShowAlways shows tips even while the form is inactive.
        toolTip1.AutoPopDelay = 5000; 
        toolTip1.InitialDelay = 1000; 
        toolTip1.ReshowDelay = 500;   
        toolTip1.ShowAlways = true;   

        // The form's full type name, namespace plus class, is the resource key for the title. The
        // same name is passed to ResourceSetting along with the controls.
        this.Text = FdResource.GetString(this.GetType().ToString());    
        
        //フォームのコントロールに対してリソースを設定する
        FdResource.ResourceSetting(this.Controls , toolTip1 , this.GetType().ToString());      
    }

}
}

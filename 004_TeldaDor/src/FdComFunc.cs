/*
 * Static helpers shared by the forms. GetFileFormat maps a PDL type and file type pair to an
 * eFileFormat, and InitFormStyle and InitFont reset the fonts of a form's controls. InitFormStyle
 * stores Control.DefaultFont in the static defaultFont field before walking the controls. InitFont
 * does nothing while that field is null, so InitFormStyle has to run first.
 */
using System;
using System.Diagnostics;
using System.Management;
using System.Windows.Forms;
using System.Drawing;
using KMFnt2Data;

namespace TeldaDor
{
/// <summary>
/// FdComFunc の概要の説明です。
/// </summary>
public class FdComFunc
{
    // Trace switch
    private static  TraceSwitch trcSwitch = MainForm.TrcSwitch;
    
    // 初期化フォームのデフォルトのフォント
    private static Font defaultFont;


    /// <summary>
    /// The constructor is private and the class has only static members, so it is not instantiated.
    /// </summary>
    private FdComFunc()
    {
    }
    
    /// <summary>
    /// PDT種別:ファイル種別からファイル形式を取得する
    /// </summary>
    /// <param name="pdlType"></param>
    /// <param name="fileType"></param>
    /// <returns></returns>
    public static eFileFormat GetFileFormat(FdPdlType pdlType , FdFileType fileType)
    {
        try
        {            
            // Stays INVALID_FILE_FORMAT unless both types match. For example, (PS, Font) gives
            // PS_FONT, while PS paired with any file type other than Font or Macro stays invalid,
            // as does any PDL type other than PCL5 and PS.
            eFileFormat ret = eFileFormat.INVALID_FILE_FORMAT;
            Trace.WriteLineIf( trcSwitch.TraceInfo,
                String.Format("[FdComFunc.GetFileFormat] pdlType : {0}, fileType : {1}",
                pdlType, fileType));
            switch(pdlType)
            {
                case FdPdlType.PCL5:
                    if (fileType==FdFileType.Font)
                    {
                        ret = eFileFormat.PCL5_FONT;
                    }
                    else if(fileType == FdFileType.Macro)
                    {
                        ret = eFileFormat.PCL5_MACRO;
                    }
                    break;
                case FdPdlType.PS:
                    if (fileType == FdFileType.Font)
                    {
                        ret = eFileFormat.PS_FONT;
                    }
                    else if (fileType == FdFileType.Macro)
                    {
                        ret = eFileFormat.PS_MACRO;
                    }
                    break;
            }
            Trace.WriteLineIf( trcSwitch.TraceInfo,
                String.Format("[FdComFunc.GetFileFormat] fileFormat : {0}", ret));
            return ret;
        }
        catch
        {
            // Errors are mapped to INVALID_FILE_FORMAT, so callers see failure and unsupported
            // input the same way.
            Trace.WriteLineIf( trcSwitch.TraceError,
                "[FdComFunc.GetFileFormat] Exception");
            return eFileFormat.INVALID_FILE_FORMAT;
        }
    }

    /// <summary>
    /// 初期化フォームの見た目を初期化する.
    /// </summary>
    /// <param name="target">初期化するフォーム</param>
    public static void InitFormStyle(Form target)
    {
        //ユーザー定義のフォント取得
        defaultFont = Control.DefaultFont; 
       
        //フォントの変更
        InitFont(target.Controls);                
    }

    /// <summary>
    /// 初期化フォームのフォントを初期化する.
    /// </summary>
    /// <param name="targetList">初期化するフォーム内のコントロール</param>
    public static void InitFont(Control.ControlCollection targetList)
    {

        // フォーム内のコントロールが存在するならば...
        if ((targetList != null) && (defaultFont != null))
        {
            FontStyle style;
            
            // フォーム内のコントロールに対して処理を行う
            foreach(Control target in targetList)
            {                                          
                // Font.Style : コントロールのフォントラベルのスタイルを変更し ないようにして
                // 初期フォントに変更する。
                style = target.Font.Style;
                // The new font takes defaultFont's family and size with the control's current
                // style, so a bold label stays bold.
                target.Font = new Font(defaultFont, style);
                

                // Recurses depth first into child controls, so controls inside containers such as
                // panels are updated too.
                InitFont(target.Controls);
            }
        }
    }
    

} //FdComFunc
}

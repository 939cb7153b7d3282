/*
 * Opens the font download help file at a topic chosen by enum. GetHelpUrl builds the path to
 * FontDL.chm in a subfolder, named after the display language, of the install directory, and falls
 * back to English when that subfolder does not exist. ShowHelp maps a ShowTopic value to a page
 * name and passes both to Help.ShowHelp.
 */
namespace TeldaDor {
    using System.Windows.Forms;
    using System.Resources;
    using System.IO;
    using System.Diagnostics;

    // *****************************************************************************
    // クラス名:  FdHelp
    // 機能：Fontダウンロードでのヘルプ共通化用
    // *****************************************************************************
    public class FdHelp {
        // add static variable to use to outout trace file
        private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

        /// <summary>
        /// Folder name used when no folder exists for the display language.
        /// </summary>
        private const string DEFAULT_CULTURE = "en";

        /// <summary>
        /// Each member's ordinal is used as an index into topicId, so members and array entries
        /// must stay in the same order and count.
        /// </summary>
        public enum ShowTopic {
            Page1,
            Page2,
            Page3,
            Page4,
            Page5,
            Page6,
            Page7,
            Page8,
            Page9,
            Page10,
            Page11,
            Page12,
            Page13,
            Page14,
            Page20_AdminPass,
            Page20_OapPass
        }

        /// <summary>
        /// Sixteen entries, one for each ShowTopic member; the last two point to anchors inside the
        /// same page.
        /// </summary>
        private static string[] topicId = { "Page01.htm",
                                          "Page02.htm",
                                          "Page03.htm",
                                          "Page04.htm",
                                          "Page05.htm",
                                          "Page06.htm",
                                          "Page07.htm",
                                          "Page08.htm",
                                          "Page09.htm",
                                          "Page10.htm",
                                          "Page11.htm",
                                          "Page12.htm",
                                          "Page13.htm",
                                          "Page14.htm",
                                          "Page20.htm#adminpassword",
                                          "Page20.htm#Detail" };

        /// <summary>
        /// Private constructor, so the class is used only through its static methods.
        /// </summary>
        private FdHelp() {
        }

        public static string GetHelpUrl() {
            string cultureUI = FdRegIO.GetDisplayLang();

            // if cultureUI is not supported then display English help
            if (Directory.Exists(Path.Combine(FdRegIO.GetIntallDir(), cultureUI)) == false) {
                cultureUI = DEFAULT_CULTURE;
            }

            // The culture name is placed directly after the install directory with no separator,
            // so the result is a valid path only if that directory string ends with one, giving,
            // for example, an install folder followed by "ja\FontDL.chm".
            string url = string.Format("{0}{1}\\FontDL.chm", FdRegIO.GetIntallDir(), cultureUI);

            Trace.WriteLineIf(trcSwitch.TraceInfo, string.Format("[FdHelp.GetHelpUrl] cultureUI = {0}, url = {1}", cultureUI, url));

            return url;
        }

        public static void ShowHelp(Control parent, ShowTopic showTopic) {
            // Page20_AdminPass has ordinal 14, which selects "Page20.htm#adminpassword"; a value
            // outside 0 to 15 would throw on the array index.
            int nShowTopic = (int)showTopic;
            string param = topicId[nShowTopic];
            string url = GetHelpUrl();

            Trace.WriteLineIf(trcSwitch.TraceInfo, string.Format("[FdHelp.ShowHelp] showTopic = {0}, param = {1}, url = {2}", nShowTopic, param, url));

            Help.ShowHelp(parent, url, HelpNavigator.Topic, param);
        }
    }
}

/*
 * Helpers for driving Windows Forms screens from tests, plus a guard for the program's per-user
 * registry key. Find and Click reach controls by name anywhere under a root. WithModals runs an
 * action while a UI-thread timer hands each newly shown form to a callback and collects
 * message-box texts. RegistryBackup copies the key's values when it is created and restores them
 * when it is disposed; if the key did not exist, it deletes the key instead.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Microsoft.Win32;

namespace TeldaDor.Tests
{
    /// <summary>Drives the dialogs as a user would: fills controls by name, clicks, and answers the modal windows that open.</summary>
    internal static class Ui
    {
        public static T Find<T>(Control root, string name) where T : Control
        {
            // Searches all descendants; the first match is returned, and an
            // IndexOutOfRangeException is thrown when no control has the name.
            return (T)root.Controls.Find(name, true)[0];
        }

        public static void Click(Control root, string name)
        {
            Find<Button>(root, name).PerformClick();
            // Processes queued messages, so work the click posted runs before the caller
            // continues.
            Application.DoEvents();
        }

        /// <summary>Runs action while a timer hands every modal window that opens (other than those
        /// already open) to onModal; message boxes are closed and their texts returned.</summary>
        public static List<string> WithModals(Action action, Action<Form> onModal = null)
        {
            var seen = new HashSet<Form>();
            // Forms already open before the action are marked seen and are never passed to
            // onModal.
            foreach (Form f in Application.OpenForms) seen.Add(f);
            var messages = new List<string>();
            // A Windows Forms timer ticks on the UI thread through the message loop. ShowDialog's
            // modal loop also pumps messages, so ticks keep firing while action is blocked inside
            // a dialog.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // Works on a copy, because closing a form or opening another one changes
                // Application.OpenForms.
                foreach (Form f in new List<Form>(GetOpenForms()))
                {
                    // Hidden forms are skipped without being marked seen, so they are handled once
                    // they become visible.
                    if (seen.Contains(f) || !f.Visible) continue;
                    seen.Add(f);
                    if (f.GetType().Name.Contains("MessageBox"))
                    {
                        // TextOf gathers the Text, the private string fields and all child texts
                        // joined by "|", so a test can find a resource string wherever the box
                        // keeps it.
                        messages.Add(TextOf(f));
                        f.Close();
                    }
                    else if (onModal != null)
                        onModal(f);
                }
            };
            timer.Start();
            // The timer is stopped and disposed even when the action throws.
            try { action(); }
            finally { timer.Stop(); timer.Dispose(); }
            return messages;
        }

        private static IEnumerable<Form> GetOpenForms()
        {
            foreach (Form f in Application.OpenForms) yield return f;
        }

        private static string TextOf(Control c)
        {
            string s = c.Text;
            foreach (var field in c.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance))
                if (field.FieldType == typeof(string)) s += "|" + field.GetValue(c);
            foreach (Control child in c.Controls) s += "|" + TextOf(child);
            return s;
        }
    }

    /// <summary>Keeps the program's registry values as they were before a test.</summary>
    internal sealed class RegistryBackup : IDisposable
    {
        private readonly Dictionary<string, object> saved = new Dictionary<string, object>();
        private readonly bool existed;

        public RegistryBackup()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(FdRegIO.RegistryKeyName))
            {
                // Records whether the key existed, which decides between deleting and restoring in
                // Dispose.
                existed = key != null;
                if (key != null)
                    foreach (string n in key.GetValueNames()) saved[n] = key.GetValue(n);
            }
        }

        public void Dispose()
        {
            if (!existed)
            {
                Registry.CurrentUser.DeleteSubKeyTree(FdRegIO.RegistryKeyName, false);
                // The parent is everything before the last backslash; it is removed only when left
                // without subkeys or values.
                string parent = FdRegIO.RegistryKeyName.Substring(0, FdRegIO.RegistryKeyName.LastIndexOf('\\'));
                using (RegistryKey p = Registry.CurrentUser.OpenSubKey(parent))
                    if (p != null && p.SubKeyCount == 0 && p.ValueCount == 0) Registry.CurrentUser.DeleteSubKey(parent, false);
                return;
            }
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(FdRegIO.RegistryKeyName))
            {
                // Values added during the test are removed first, then the saved ones are written
                // back; subkeys are not touched.
                foreach (string n in key.GetValueNames()) key.DeleteValue(n);
                foreach (var kv in saved) key.SetValue(kv.Key, kv.Value);
            }
        }
    }
}

/*
 * Detects the host operating system. GetOS maps the runtime platform ID directly to the matching
 * Windows enum value. For any other platform it runs uname -s through DiscoverUnixKernel and
 * recognises only the exact answers Linux and Darwin. Everything else, including a uname that
 * cannot be run, yields Unknown.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace DRADEVIO.OpenAPISDK.Common
{
    /// <summary>
    /// OS名称を返す一般共通処理クラス
    /// </summary>
    public class OperatingSystemCheck
    {
        /// <summary>
        /// 本のアプリケーションが動いているOS名称を列挙する。
        /// </summary>
        public enum EnumOperatingSystem
        {
            #region 定義
            /// <summary>
            /// その他のOSで動いている。
            /// </summary>
            Unknown = 0,
            /// <summary>
            /// Windows NTで動いている。
            /// </summary>
            Win32NT = 1,
            /// <summary>
            /// Windows CEで動いている。
            /// </summary>
            WinCE = 2,
            /// <summary>
            /// Windowsで動いている。
            /// </summary>
            Win32Windows = 3,
            /// <summary>
            /// Win32sで動いている。
            /// </summary>
            Win32S = 4,
            /// <summary>
            /// unameの結果が'Linux'のバイナリで動いている。
            /// </summary>
            Linux = 5,
            /// <summary>
            /// unameの結果が'Darwin'のバイナリで動いている。
            /// </summary>
            Darwin = 6,
            #endregion
        }

        /// <summary>
        /// 本のアプリケーションが動いているOS名称を列挙する。
        /// </summary>
        /// <returns>機器のOS名称。</returns>
        public static EnumOperatingSystem GetOS()
        {
            OperatingSystem   os       = Environment.OSVersion;
            PlatformID     pid       = os.Platform;

            switch (pid)
            {
                case System.PlatformID.Win32NT:
                    return EnumOperatingSystem.Win32NT;
                    
                case System.PlatformID.WinCE:
                    return EnumOperatingSystem.WinCE;

                case System.PlatformID.Win32Windows:
                    return EnumOperatingSystem.Win32Windows;
                    
                case System.PlatformID.Win32S:
                    return EnumOperatingSystem.Win32S;
            
                // Non-Windows platform IDs land here, so each call on a Unix-like host starts a
                // child process; the result is not cached.
                default:
                    string kernel = DiscoverUnixKernel();
                    // A null kernel from a failed lookup, or any answer other than exactly Linux
                    // or Darwin, falls to default and returns Unknown.
                    switch (kernel)
                    {
                        case "Linux":
                            return EnumOperatingSystem.Linux;
                            
                        case "Darwin":
                            // MacOS X
                            return EnumOperatingSystem.Darwin;

                        default:
                            // Unknown OS
                            break;
                    }
                    break;
            }
            return EnumOperatingSystem.Unknown;
        }

        /// <summary>
        /// [nix]端末からカーネルの情報を取得し、カーネルの種類を特定する。
        /// </summary>
        /// <returns>[nix]端末から取得したカーネル名。</returns>
        private static string DiscoverUnixKernel()
        {
            ProcessStartInfo info = new ProcessStartInfo();
            // -s asks uname for the kernel name only, printed as a single line.
            info.Arguments = "-s";
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            // UseShellExecute must be false for the output redirection to take effect.
            info.UseShellExecute = false;

            // /usr/bin/uname is tried before /bin/uname, and the same ProcessStartInfo is reused
            // with only FileName changed.
            foreach (string path in new string[]{"/usr/bin/uname", "/bin/uname"})
            {
                string returndata;

                // Find [uname] command.
                try
                {
                    info.FileName = path;
                    Process proc = Process.Start(info);
                    StreamReader read = proc.StandardOutput;
                    // Only the first line is read and trimmed; if the process cannot start or
                    // prints nothing, Start, ReadLine or Trim throws, and the next path is tried.
                    returndata = read.ReadLine().Trim();
                }
                catch
                {
                    continue;
                }
                return returndata;
            }

            // Cannot find [uname] command.
            return null;
        }
    }
}

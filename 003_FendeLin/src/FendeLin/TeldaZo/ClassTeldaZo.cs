/*
 * Holds the application's persisted settings and its shared static state. ClassKs102 wraps GetEnv
 * and SetEnv from its base class, storing each setting as text under the Env01 section and passing
 * a default to every GetEnv call. ClassTeldaZo holds static references that other code assigns and
 * reads, and it builds the per-user settings folder. It also checks for the 7-Zip executable and
 * resets the archive type when it is missing, and it derives volume names and output file names
 * from paths.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace FendeLin.TeldaZo
{
    internal class ClassKs102 : Ks102_base
    {
        /// <summary>
        /// Main window position and size. The getters default to 100, 100 and 469 by 270, and the
        /// setters ignore values of 0 or less, keeping the stored value.
        /// </summary>
        internal int MainTop
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "MainTop", 100));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "MainTop", true);
            }
        }
        internal int MainLeft
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "MainLeft", 100));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "MainLeft", true);
            }
        }
        internal int MainHeight
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "MainHeight", 270));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "MainHeight", true);
            }
        }
        internal int MainWidth
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "MainWidth", 469));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "MainWidth", true);
            }
        }

        /// <summary>
        /// Same pattern for the Env window, with defaults of 100, 100 and 760 by 600.
        /// </summary>
        internal int EnvTop
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "EnvTop", 100));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "EnvTop", true);
            }
        }
        internal int EnvLeft
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "EnvLeft", 100));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "EnvLeft", true);
            }
        }
        internal int EnvWidth
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "EnvWidth", 760));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "EnvWidth", true);
            }
        }
        internal int EnvHeight
        {
            get
            {
                return Convert.ToInt32(GetEnv("Env01", "EnvHeight", 600));
            }
            set
            {
                if (value > 0) SetEnv(value.ToString(), "Env01", "EnvHeight", true);
            }
        }

        /// <summary>
        /// Check7ZipExist tests this path with File.Exists, not the SevenZipExist flag, to decide
        /// whether 7-Zip is available.
        /// </summary>
        internal string SevenZipPath
        {
            get
            {
                return GetEnv("Env01", "SevenZipPath", @"C:\Program Files\7-Zip\7z.exe");
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "SevenZipPath", true);
            }
        }

        /// <summary>
        /// Records the last result of Check7ZipExist, which uses it to show the missing message
        /// only when 7-Zip had been present before.
        /// </summary>
        internal bool SevenZipExist
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "SevenZipExist", false));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "SevenZipExist", true);
            }
        }

        /// <summary>
        /// Stored as the enum's integer under the key MakeFileType, with a default of 1, which is
        /// Iso. The setter skips values of 0 or less, and no ArchiveFileType member has such a
        /// value.
        /// </summary>
        internal ClassTeldaZo.ArchiveFileType ArcFileType
        {
            get
            {
                return (ClassTeldaZo.ArchiveFileType)Convert.ToInt32(GetEnv("Env01", "MakeFileType", 1));
            }
            set
            {
                if ((int)value > 0) SetEnv(((int)value).ToString(), "Env01", "MakeFileType", true);
            }
        }

        internal bool AutomaticUpdates
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "AutomaticUpdates", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "AutomaticUpdates", true);
            }
        }

        internal bool InstalledAutomatically
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "InstalledAutomatically", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "InstalledAutomatically", true);
            }
        }

        internal DateTime LastUpdateCheck
        {
            get
            {
                return DateTime.FromOADate(Convert.ToDouble(GetEnv("Env01", "LastUpdateCheck", 0)));
            }
            set
            {
                SetEnv(value.ToOADate().ToString(), "Env01", "LastUpdateCheck", true);
            }
        }

        internal string UpdateInfUrl
        {
            get
            {
                return GetEnv("Env01", "UpdateInfUrl", "https://www.softhouse.example/soft/teldazo/update_inf.xml");
            }
            set
            {
                SetEnv(value, "Env01", "UpdateInfUrl", true);
            }
        }

        internal bool WithBase64
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "WithBase64", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "WithBase64", true);
            }
        }

        internal bool UseMakeIso2
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "UseMakeIso2", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "UseMakeIso2", true);
            }
        }

        internal bool IsDirectCreate
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "IsDirectCreate", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "IsDirectCreate", true);
            }
        }

        /// <summary>
        /// LastCulture falls back to empty text and ThisCulture to "jp" when nothing is stored.
        /// </summary>
        internal string LastCulture
        {
            get
            {
                return GetEnv("Env01", "LastCulture", string.Empty);
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "LastCulture", true);
            }
        }

        internal string ThisCulture
        {
            get
            {
                return GetEnv("Env01", "ThisCulture", "jp");
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "ThisCulture", true);
            }
        }

        internal string LastPwd
        {
            get
            {
                return GetEnv("Env01", "LastPwd", string.Empty);
            }
            set
            {
                SetEnv(value, "Env01", "LastPwd", true);
            }
        }

        internal bool NotifyDifferentPwd
        {
            get
            {
                return Convert.ToBoolean(GetEnv("Env01", "NotifyDifferentPwd", true));
            }
            set
            {
                SetEnv(value.ToString(), "Env01", "NotifyDifferentPwd", true);
            }
        }

    }


    /// <summary>
    /// The static members act as application-wide state. C_Ks102 and F_Main must be assigned before
    /// Check7ZipExist runs, because it uses both.
    /// </summary>
    internal class ClassTeldaZo
    {
        internal static ClassKs102 C_Ks102;
        internal static KsLog C_KsLog;
        internal static bool Is_in_debug_mode;
        internal static string AppFullName;
        internal static ClassTheme C_Theme;
        internal static FormMain F_Main;
        internal static KsIso C_KsIso;

        /// <summary>
        /// The target .NET version is kept as separate major, minor and revision numbers, 6.0.0
        /// here.
        /// </summary>
        internal static int TargetDotNetMajor = 6;
        internal static int TargetDotNetMinor = 0;
        internal static int TargetDotNetRevision = 0;

        /// <summary>.NETのダウンロードURL</summary>
        internal static string DotNetUrl = "https://dotnet.microsoft.com/ja-jp/download/dotnet/6.0";
        /// <summary>
        /// Numbering starts at 1, so 0 matches no member; Iso and Zip are the only types kept when
        /// 7-Zip is missing.
        /// </summary>
        internal enum ArchiveFileType
        {
            Iso = 1,
            Zip,
            Zip_7,
            EncZip_7,
            _7z,
            Enc7z
        }

        /// <summary>
        /// Returns a folder under the per-user LocalApplicationData path, with a separate
        /// TeldaZoDebug folder in debug mode so that debug runs use their own settings. The folder
        /// is created if missing, and the path ends with a separator so callers can append a file
        /// name directly.
        /// </summary>
        internal static string EnvPath()
        {
            string retVal;
            if (Is_in_debug_mode)
            {
                retVal = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                retVal = retVal + Path.DirectorySeparatorChar + "Miravik" + Path.DirectorySeparatorChar + "TeldaZoDebug" + Path.DirectorySeparatorChar;
                if (Directory.Exists(retVal) == false) Directory.CreateDirectory(retVal);
                return retVal;
            }
            else
            {
                retVal = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
                retVal = retVal + Path.DirectorySeparatorChar + "Miravik" + Path.DirectorySeparatorChar + "TeldaZo" + Path.DirectorySeparatorChar;
                if (Directory.Exists(retVal) == false) Directory.CreateDirectory(retVal);
                return retVal;
            }
        }

        /// <summary>
        /// Returns whether the configured 7-Zip executable exists, and keeps SevenZipExist, the
        /// selected type and the main form label in step with that result.
        /// </summary>
        internal static bool Check7ZipExist()
        {
            if (File.Exists(C_Ks102.SevenZipPath))
            {
                C_Ks102.SevenZipExist = true;
                F_Main.SetLabelTopText(C_Ks102.ArcFileType);
                return true;
            }
            else
            {
                // The message appears only on the change from present to missing, not on every
                // check while 7-Zip stays absent.
                if (C_Ks102.SevenZipExist == true)
                {
                    MsgBox.ShowDialog(Properties.Resources._7Zip_doesn_t_exist, AppFullName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                C_Ks102.SevenZipExist = false;
                // Types other than Iso and Zip are reset to Iso when the executable is missing;
                // Iso and Zip are left as they are.
                if (C_Ks102.ArcFileType != ClassTeldaZo.ArchiveFileType.Iso && C_Ks102.ArcFileType != ClassTeldaZo.ArchiveFileType.Zip)
                {
                    C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Iso;
                }
                F_Main.SetLabelTopText(ClassTeldaZo.ArchiveFileType.Iso);
                return false;
            }
        }

        /// <summary>
        /// Takes the file name without its extension and cuts it to 15 characters. For example,
        /// C:\work\QuarterlyReportFinal.docx gives QuarterlyReport.
        /// </summary>
        internal static string MakeVolumeNameFromSrcPath(string srcPath)
        {
            var retVal = Path.GetFileNameWithoutExtension(srcPath);
            if (retVal.Length > 15) retVal = retVal.Substring(0, 15);
            return retVal;
        }

        /// <summary>filename を255バイトに収まるように拡張子を付加する</summary>
        internal static string AddExtension(string orgFilename, string extension)
        {
            // Only the name part changes, because the directory is split off and put back
            // unchanged. Paths up to 240 characters keep their extension, so b.txt with .iso
            // becomes b.txt.iso; longer paths drop the old extension first and give b.iso.
            string FileName = Path.GetFileName(orgFilename);
            string DirName = orgFilename.Substring(0, orgFilename.Length - FileName.Length);
            if (orgFilename.Length > 240)
            {
                FileName = Path.GetFileNameWithoutExtension(FileName);
            }
            return DirName + FileName + extension;
        }

    }
}

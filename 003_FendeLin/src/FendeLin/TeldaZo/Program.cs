/*
 * Starts the WinForms app by setting display options and quitting if another instance is already
 * running. It then sets up logging, loads the settings and picks the UI culture before running
 * FormMain with any command-line arguments. The log object is built before the settings so that a
 * failed settings read can be logged. The settings are read before the culture step because that
 * step uses their culture fields. If FormMain fails to load an assembly, the user may be offered a
 * .NET download page instead.
 */
using System.Globalization;

namespace FendeLin.TeldaZo;

internal static class Program
{
    /// <summary>
    /// アプリケーションのメイン エントリ ポイントです。
    /// </summary>
    [STAThread]
    static void Main(string[] args)
    {
        // High DPI モード
        Application.SetHighDpiMode(HighDpiMode.DpiUnaware);

        // 既定のフォント等
        Application.EnableVisualStyles();
        Application.SetCompatibleTextRenderingDefault(false);

        // ２重起動チェック
        if (KsFunc.IsDoubleStart())
        {
            // No message loop runs yet at this point, so the return is what ends Main.
            Application.Exit();
            return;
        }

        // デバッグモードのチェック
        ClassTeldaZo.Is_in_debug_mode = File.Exists($@"{Environment.CurrentDirectory}{Path.DirectorySeparatorChar}In_debug_mode.txt");

        // エラー処理クラスの初期化
        ClassTeldaZo.C_KsLog = new KsLog();
        ClassTeldaZo.C_KsLog.LogPath = ClassTeldaZo.EnvPath();
        ClassTeldaZo.C_KsLog.IsDisplayAlerts = true;
        ClassTeldaZo.C_KsLog.AddHandlers();
        ClassTeldaZo.C_KsLog.WriteLogExecTime();

        // 設定保存クラスの初期化と読み込み
        ClassTeldaZo.C_Ks102 = new ClassKs102();
        ClassTeldaZo.C_Ks102.FilePath = ClassTeldaZo.EnvPath();
        // If the read fails, the error is logged and the freshly constructed instance is written
        // out in place of the unreadable file.
        try { ClassTeldaZo.C_Ks102.ReadXml(null, null); } catch (Exception ex)
        {
            ClassTeldaZo.C_KsLog.WriteLog(ex);
            ClassTeldaZo.C_Ks102.WriteXml(null, null);
        }

        // アプリケーション名
        ClassTeldaZo.AppFullName = $"{KsFunc.ThisAppName()} Ver.{KsFunc.ThisAssemblyVersion()}";

        // カルチャ
        var l_culture = CultureInfo.CurrentCulture;
        // The stored culture fields are reset only when the OS culture's parent changes, for
        // example to "ja" from ja-JP. A ThisCulture chosen earlier survives as long as the OS
        // culture stays the same.
        if (l_culture.Parent.Name != ClassTeldaZo.C_Ks102.LastCulture)
        {
            ClassTeldaZo.C_Ks102.LastCulture = l_culture.Parent.Name;
            ClassTeldaZo.C_Ks102.ThisCulture = l_culture.Parent.Name;
        }
        // Any ThisCulture that starts with "ja" selects Japanese, and everything else selects the
        // invariant culture; for example, "en" from en-US gives CultureInfo("").
        var Culture = ClassTeldaZo.C_Ks102.ThisCulture.StartsWith("ja") ? new CultureInfo("ja") : new CultureInfo("");
        Thread.CurrentThread.CurrentCulture = Culture;
        Thread.CurrentThread.CurrentUICulture = Culture;

        // 最上位のフォームのインスタンス化
        try
        {
            ClassTeldaZo.F_Main = new FormMain();
            // GetUpperBound(0) is -1 for an empty array, so StrArgs is set only when arguments
            // were given.
            if (args.GetUpperBound(0) >= 0)
            {
                ClassTeldaZo.F_Main.StrArgs = args;
            }
            Application.Run(ClassTeldaZo.F_Main);
        }
        catch (Exception ex)
        {
            // This branch handles only an assembly-load failure where the version comparison is
            // also below 1; any other exception is rethrown.
            if (ex.Message.Contains("Could not load file or assembly") && KsFunc.CompareDotNetCoreLatestVersion(ClassTeldaZo.TargetDotNetMajor, ClassTeldaZo.TargetDotNetMinor, ClassTeldaZo.TargetDotNetRevision + 1) < 1)
            {
                // .NET バージョンが対応していない
                ClassTeldaZo.C_KsLog.WriteLog("DotNet version are not compatible.", "", "");
                if (MsgBox.ShowDialog(Properties.Resources.Please_install + " \".NET " +
                    ClassTeldaZo.TargetDotNetMajor + "." + ClassTeldaZo.TargetDotNetMinor + "." + ClassTeldaZo.TargetDotNetRevision +
                    "\" " + Properties.Resources.Please_install2 + $"\r\n" + Properties.Resources.Open_the_download_page,
                    KsFunc.ThisAppName(),
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Warning) == DialogResult.OK)
                {
                    try
                    {
                        KsFunc.WebBrowsing(ClassTeldaZo.DotNetUrl);
                    }
                    catch (Exception ex2)
                    {
                        ClassTeldaZo.C_KsLog.WriteLog(ex2);
                        MsgBox.ShowDialog(Properties.Resources.Failed_to_launch_the_browser, KsFunc.ThisAppName(), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            else throw;
        }
    }
}

using System.Data;
using System.Diagnostics;
using System.Text;
using System.Xml;

namespace FendeLin.TeldaZo;

/// <summary>
/// Starts KsUpdate.exe, built beside TeldaZo.exe, and reads the update information it fetches into
/// the data folder.
/// </summary>
internal static class KsUpdate
{
    private static string DataFolder => KsFunc.RemoveDirectorySeparatorChar(ClassTeldaZo.EnvPath());

    /// <summary>A failure to start is logged, so a missing updater never stops TeldaZo.</summary>
    private static Process Start(string arguments)
    {
        try
        {
            return Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KsUpdate.exe"), arguments);
        }
        catch (Exception ex)
        {
            ClassTeldaZo.C_KsLog.WriteLog(ex);
            return null;
        }
    }

    /// <summary>Fetches the update information in the background and notes the day of the check.</summary>
    internal static void ExecDownloadInf()
    {
        Start($"ExecDownloadInf \"{DataFolder}\" \"{ClassTeldaZo.C_Ks102.UpdateInfUrl}\"")?.Dispose();
        ClassTeldaZo.C_Ks102.LastUpdateCheck = DateTime.Today;
    }

    internal static void ExecDownloadInfWaitForExit(int ms)
    {
        using Process process = Start($"ExecDownloadInf \"{DataFolder}\" \"{ClassTeldaZo.C_Ks102.UpdateInfUrl}\"");
        ClassTeldaZo.C_Ks102.LastUpdateCheck = DateTime.Today;
        process?.WaitForExit(ms);
    }

    internal static void ExecUpdate()
    {
        Start($"ExecUpdate \"{DataFolder}\" {ClassTeldaZo.C_Ks102.InstalledAutomatically.ToString().ToLowerInvariant()}")?.Dispose();
    }

    /// <summary>
    /// True when update_inf.xml in the data folder names (in its row flagged '*', as KsUpdate reads
    /// it) a version newer than this program's.
    /// </summary>
    internal static bool CheckUpdateInf()
    {
        string path = Path.Combine(DataFolder, "update_inf.xml");
        if (!File.Exists(path))
        {
            return false;
        }

        try
        {
            using DataTable dt = new("update_inf");
            foreach (string column in new[] { "flg", "version", "url", "size" })
            {
                dt.Columns.Add(column);
            }

            using (StreamReader sr = new(path, Encoding.UTF8))
            using (XmlReader xr = XmlReader.Create(sr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                dt.ReadXml(xr);
            }

            DataRow[] rows = dt.Select("flg = '*'");
            return rows.Length > 0
                && Version.TryParse(KsFunc.NVL(rows[0]["version"], string.Empty), out Version latest)
                && latest > new Version(KsFunc.ThisAssemblyVersion());
        }
        catch (Exception ex)
        {
            ClassTeldaZo.C_KsLog.WriteLog(ex);
            return false;
        }
    }
}

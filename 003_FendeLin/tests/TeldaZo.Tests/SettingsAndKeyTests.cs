/*
 * Drives TeldaZo's settings, key files, FormMain jobs, update check and log ZIP. Private fields
 * and methods are reached through reflection. Each test puts a new KsLog and ClassKs102 into
 * ClassTeldaZo's static fields, so the code under test reads them from there. Modal dialogs are
 * answered by WinForms timers, which can tick only while the blocking call under test pumps
 * messages. Tests that switch on debug mode switch it off again in finally.
 */
using System.Diagnostics;
using System.IO.Compression;
using System.Reflection;
using System.Windows.Forms;
using FendeLin;
using FendeLin.Grid;
using FendeLin.Crypt;
using FendeLin.TeldaZo;
using FendeLin.TeldaZo.Properties;

namespace TeldaZo.Tests;

/// <summary>Settings, key files and the update check as TeldaZo runs them (forms need a display).</summary>
public class SettingsAndKeyTests : IDisposable
{
    /// <summary>
    /// Each test instance gets its own folder for settings, key files and archives.
    /// </summary>
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "tz_" + Guid.NewGuid().ToString("N"));

    public SettingsAndKeyTests()
    {
        Directory.CreateDirectory(_dir);
        // These replace the shared static log and settings, so no test inherits values from an
        // earlier one. The log writes into the test folder.
        ClassTeldaZo.C_KsLog = new KsLog { LogPath = _dir, IsDisplayAlerts = false };
        ClassTeldaZo.C_Ks102 = new ClassKs102();
    }

    public void Dispose() => Directory.Delete(_dir, true);

    [Fact]
    public void Settings_SurviveWriteAndRead()
    {
        ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Enc7z;
        ClassTeldaZo.C_Ks102.UseMakeIso2 = false;
        ClassTeldaZo.C_Ks102.LastUpdateCheck = new DateTime(2026, 12, 1);
        ClassTeldaZo.C_Ks102.UpdateInfUrl = "http://127.0.0.1:8765/update_inf.xml";
        // WriteXml and ReadXml take the folder and the file name separately.
        ClassTeldaZo.C_Ks102.WriteXml(_dir, "settings.xml");

        ClassKs102 read = new();
        // A new instance reads the file, so every value checked below must come from the XML.
        read.ReadXml(_dir, "settings.xml");

        Assert.Equal(ClassTeldaZo.ArchiveFileType.Enc7z, read.ArcFileType);
        Assert.False(read.UseMakeIso2);
        Assert.Equal(new DateTime(2026, 12, 1), read.LastUpdateCheck);
        Assert.Equal("http://127.0.0.1:8765/update_inf.xml", read.UpdateInfUrl);
    }

    /// <summary>
    /// The flags used for every private instance field and method reached below.
    /// </summary>
    private const BindingFlags Any = BindingFlags.NonPublic | BindingFlags.Instance;

    /// <summary>Answers FormEnv's (Mono's managed) save dialog: the target goes into its file name box, then Save.</summary>
    private static void AnswerSaveDialog(FormEnv env, string path)
    {
        // Reads the form's private saveFileDialog1, then the managed dialog's own combo box and
        // Save button. Renaming any of these fields breaks this helper.
        SaveFileDialog dialog = (SaveFileDialog)typeof(FormEnv).GetField("saveFileDialog1", Any).GetValue(env);
        ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", Any).GetValue(dialog)).Text = path;
        ((Button)typeof(FileDialog).GetField("openSaveButton", Any).GetValue(dialog)).PerformClick();
    }

    [Fact]
    public void KeyFile_FromFormEnv_FillsThePassword_AndLastPwdChecksOnlyThatPassword()
    {
        // The key file is written to this path and read back by FormPwdInput.
        string keyFile = Path.Combine(_dir, "NoTitle.pwd");
        string password = null;
        using (FormEnv env = new())
        {
            using System.Windows.Forms.Timer timer = new() { Interval = 300 };
            // The flag makes the save dialog be answered only once. Later ticks just wait for
            // FormCreatedKey to appear.
            bool answered = false;
            // The first tick with no FormCreatedKey fills in the save dialog. A later tick copies
            // the key from textBoxKey and closes the form, and that lets the click handler finish.
            timer.Tick += (_, _) =>
            {
                FormCreatedKey shown = Application.OpenForms.OfType<FormCreatedKey>().FirstOrDefault();
                if (shown != null)
                {
                    timer.Stop();
                    password = ((TextBox)typeof(FormCreatedKey).GetField("textBoxKey", Any).GetValue(shown)).Text;
                    shown.Close();
                }
                else if (!answered)
                {
                    answered = true;
                    AnswerSaveDialog(env, keyFile);
                }
            };
            timer.Start();
            // The timer ticks only while this call pumps messages, as its modal dialogs do.
            typeof(FormEnv).GetMethod("buttonCreateKeyFile_Click", Any).Invoke(env, new object[] { env, EventArgs.Empty });
        }
        // The created key is 32 characters long.
        Assert.Equal(32, password.Length);

        using FormPwdInput form = new();
        // This loads the key file into the form, as choosing that file would.
        typeof(FormPwdInput).GetMethod("PwdFileInput", Any).Invoke(form, new object[] { keyFile });

        // The key read from the file must equal the key shown when it was made.
        Assert.Equal(password, form.StrKey);
        string check = Convert.ToBase64String(Resources.ptest);
        // LastPwd decrypts to the Base64 of the ptest resource only with the key's password. Any
        // other password gives different text.
        Assert.Equal(check, new KsCrypt().Decrypt(ClassTeldaZo.C_Ks102.LastPwd, KsFunc.ToBytes(password)));
        Assert.NotEqual(check, new KsCrypt().Decrypt(ClassTeldaZo.C_Ks102.LastPwd, KsFunc.ToBytes("another password")));
    }

    [Fact]
    public void CopiedKey_ReachesOtherPrograms_AndTheirTextCanStillBePasted()
    {
        using FormCreatedKey key = new() { NewKey = "0123456789abcdefghijklmnopqrstuv" };
        // The form is shown first, so its copy button is visible when clicked.
        key.Show();
        ((Button)typeof(FormCreatedKey).GetField("buttonCopyToClipbord", Any).GetValue(key)).PerformClick();
        // xclip -o prints the clipboard, which this process owns after the copy.
        using (Process read = Process.Start(new ProcessStartInfo("xclip", "-selection clipboard -o") { UseShellExecute = false, RedirectStandardOutput = true }))
        {
            while (!read.HasExited) Application.DoEvents(); // this process answers xclip's request
            // The output is read only after xclip has exited, since the loop above had to serve
            // its request first.
            Assert.Equal("0123456789abcdefghijklmnopqrstuv", read.StandardOutput.ReadToEnd());
        }

        // Another program copies text and keeps the clipboard.
        using (Process copy = Process.Start(new ProcessStartInfo("xclip", "-selection clipboard") { UseShellExecute = false, RedirectStandardInput = true }))
        {
            // Closing stdin ends the input, so xclip takes the clipboard and the wait below can
            // finish.
            copy.StandardInput.Write("secret pw");
            copy.StandardInput.Close();
            copy.WaitForExit();
        }
        // The clipboard now belongs to xclip, and GetText must still return its text.
        Assert.Equal("secret pw", Clipboard.GetText());
    }

    [Fact]
    public void AFolderNamedLikeAListedOne_IsRefused()
    {
        // The two folders share the last name "Photos" but have different parents.
        Directory.CreateDirectory(Path.Combine(_dir, "a", "Photos"));
        Directory.CreateDirectory(Path.Combine(_dir, "b", "Photos"));
        using FormMain form = new();
        form.Show();
        MethodInfo add = typeof(FormMain).GetMethod("RaltaLiaAddDataFromArrey", Any);
        // The first folder is accepted; the second is refused because a listed entry already has
        // its name.
        Assert.True((bool)add.Invoke(form, new object[] { new[] { Path.Combine(_dir, "a", "Photos") } }));
        Assert.False((bool)add.Invoke(form, new object[] { new[] { Path.Combine(_dir, "b", "Photos") } }));
    }

    /// <summary>Runs FormMain's drop job on the given folder; each FormMsgBox is answered with the named button and its text kept, and a Cancel button shown beside it noted.</summary>
    private static List<string> RunDropJob(FormMain form, string folder, string button)
    {
        // Collects the text of each FormMsgBox answered, in the order they appear.
        List<string> shown = new();
        using System.Windows.Forms.Timer timer = new() { Interval = 200 };
        timer.Tick += (_, _) =>
        {
            // ToList takes a copy, because clicking closes the form and changes OpenForms during
            // the loop.
            foreach (FormMsgBox box in Application.OpenForms.OfType<FormMsgBox>().Where(f => f.Visible).ToList())
            {
                shown.Add(box.Msg_Message);
                // Adds "Cancel shown" when FormMain's buttonC is visible while the box is open.
                if (((Button)typeof(FormMain).GetField("buttonC", Any).GetValue(form)).Visible) shown.Add("Cancel shown");
                ((Button)typeof(FormMsgBox).GetField(button, Any).GetValue(box)).PerformClick();
            }
        };
        timer.Start();
        // The folder is listed first. MakeByDragDrop then works on what the grid holds.
        Assert.True((bool)typeof(FormMain).GetMethod("RaltaLiaAddDataFromArrey", Any).Invoke(form, new object[] { new[] { folder } }));
        typeof(FormMain).GetMethod("MakeByDragDrop", Any).Invoke(form, null);
        RaltaLia grid = (RaltaLia)typeof(FormMain).GetField("raltaLia1", Any).GetValue(form);
        // Events are pumped until the grid is empty or 20 seconds have passed. An empty grid is
        // taken as the end of the job.
        for (DateTime end = DateTime.Now.AddSeconds(20); grid.Rows > 0 && DateTime.Now < end;)
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
        return shown;
    }

    [Fact]
    public void ZipOfAMissingFolder_ShowsTheWarningNamingIt()
    {
        // With Zip chosen, the missing folder must lead to exactly one warning and no visible
        // Cancel button.
        ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Zip;
        string missing = Path.Combine(_dir, "Missing");
        using FormMain form = new();
        form.Show();

        Assert.Equal(new[] { missing + ": " + Resources.The_folder_is_invalid }, RunDropJob(form, missing, "button3"));
    }

    [Fact]
    public void NoToOverwrite_ResetsTheWindowForTheNextDrop()
    {
        ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Iso;
        string folder = Path.Combine(_dir, "Photos");
        Directory.CreateDirectory(folder);
        // An existing Photos.iso makes the job ask whether to overwrite it.
        File.WriteAllText(folder + ".iso", "old");
        using FormMain form = new();
        form.Show();

        // Only the overwrite question appears, and no Cancel is noted.
        Assert.Single(RunDropJob(form, folder, "button3")); // YesNo: button3 is No
        // Answering No keeps the old image untouched.
        Assert.Equal("old", File.ReadAllText(folder + ".iso"));
        // The grid is emptied and labelFolder shown again, ready for the next drop.
        Assert.Equal(0, ((RaltaLia)typeof(FormMain).GetField("raltaLia1", Any).GetValue(form)).Rows);
        Assert.True(((Label)typeof(FormMain).GetField("labelFolder", Any).GetValue(form)).Visible);
    }

    [Fact]
    public void EnterWithADriveRoot_OpensTheSaveDialogInIt()
    {
        // The root of the temp path, for example "/" or "C:\".
        string root = Path.GetPathRoot(_dir);
        using FormMain form = new();
        form.Show();
        SaveFileDialog dialog = (SaveFileDialog)typeof(FormMain).GetField("saveFileDialog1", Any).GetValue(form);
        using System.Windows.Forms.Timer timer = new() { Interval = 300 };
        timer.Tick += (_, _) =>
        {
            // The timer stops before it clicks, so Cancel is pressed only once.
            timer.Stop();
            ((Button)typeof(FileDialog).GetField("cancelButton", Any).GetValue(dialog)).PerformClick();
        };
        timer.Start();
        Assert.True((bool)typeof(FormMain).GetMethod("RaltaLiaAddDataFromArrey", Any).Invoke(form, new object[] { new[] { root } }));
        // This returns only after the timer has canceled the dialog.
        typeof(FormMain).GetMethod("MakeByButtonEnt", Any).Invoke(form, null);
        // The dialog must have been pointed at the root itself.
        Assert.Equal(root, dialog.InitialDirectory);
    }

    [Fact]
    public void CheckUpdateInf_IsTrueOnlyForANewerVersionFlaggedStar()
    {
        // Set before EnvPath is read below, and reset in finally.
        ClassTeldaZo.Is_in_debug_mode = true;
        string path = Path.Combine(ClassTeldaZo.EnvPath(), "update_inf.xml");
        const string row = "<update_inf><flg>{0}</flg><version>{1}</version><url>http://127.0.0.1/x.exe</url><size>1</size></update_inf>";
        try
        {
            // The newer version sits in an unflagged row and the flagged row holds an old one, so
            // the result must be false.
            File.WriteAllText(path, "<root>" + string.Format(row, "", "999.0.0.0") + string.Format(row, "*", "0.0.0.1") + "</root>");
            Assert.False(KsUpdate.CheckUpdateInf());

            // Now the flagged row holds the newer version, so the result must be true.
            File.WriteAllText(path, "<root>" + string.Format(row, "*", "999.0.0.0") + "</root>");
            Assert.True(KsUpdate.CheckUpdateInf());
        }
        finally
        {
            File.Delete(path);
            ClassTeldaZo.Is_in_debug_mode = false;
        }
    }

    [Fact]
    public void LogZip_HoldsThisMonthsLog()
    {
        ClassTeldaZo.Is_in_debug_mode = true;
        ClassTeldaZo.C_KsLog.LogPath = ClassTeldaZo.EnvPath();
        // The log file name is set here, so the expected file name below is known.
        ClassTeldaZo.C_KsLog.LogFileName = "TeldaZo_exe"; // KsLog's name from the entry file, which the test host lacks
        ClassTeldaZo.C_KsLog.WriteLog("zip test");
        // The expected name is the log name plus an underscore and this year and month, then
        // ".log".
        string log = Path.Combine(ClassTeldaZo.EnvPath(), ClassTeldaZo.C_KsLog.LogFileName + DateTime.Now.ToString("_yyyyMM") + ".log");
        string zip = Path.Combine(_dir, "logs.zip");
        try
        {
            using FormEnv env = new();
            using System.Windows.Forms.Timer timer = new() { Interval = 300 };
            timer.Tick += (_, _) =>
            {
                timer.Stop();
                AnswerSaveDialog(env, zip);
            };
            timer.Start();
            typeof(FormEnv).GetMethod("buttonCreateZipFile_Click", Any).Invoke(env, new object[] { env, EventArgs.Empty });

            using ZipArchive archive = ZipFile.OpenRead(zip);
            // The archive must hold exactly this one file, stored under its bare name.
            Assert.Equal(new[] { Path.GetFileName(log) }, archive.Entries.Select(e => e.Name));
        }
        finally
        {
            // Deletes the log written outside the test folder.
            File.Delete(log);
            ClassTeldaZo.Is_in_debug_mode = false;
        }
    }
}

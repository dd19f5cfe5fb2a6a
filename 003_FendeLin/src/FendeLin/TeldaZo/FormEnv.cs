/*
 * A settings window that copies the shared ClassTeldaZo.C_Ks102 settings into its controls on Load
 * and writes them back in two ways. Most check boxes, the format radio buttons and the 7-Zip path
 * are stored as soon as they change; the window bounds and three check boxes are stored in
 * FormClosed, which then calls WriteXml. Clicking a tab loads that tab's content: the manual page
 * in a browser, the licence text, or a confirm-and-open prompt for a web page. Buttons create an
 * encrypted random-password file, zip recent log files, pick the 7-Zip executable and check for
 * updates. Clicking a language label saves the culture, then closes this form and the main form
 * and restarts the application.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Windows.Forms;
using FendeLin.Crypt;
using FendeLin.TeldaZo.Properties;

namespace FendeLin.TeldaZo
{
    public partial class FormEnv : Form
    {
        /// <summary>
        /// Built in code rather than in InitializeComponent and docked to fill tabPage2;
        /// tabControl1_Click navigates it to the manual page for the current culture.
        /// </summary>
        private WebBrowser webBrowser1;

        public FormEnv()
        {
            // Has to run first, because tabPage2 does not exist until InitializeComponent creates
            // it.
            InitializeComponent();

            webBrowser1 = new WebBrowser();
            webBrowser1.Dock = DockStyle.Fill;
            webBrowser1.Name = "webBrowser1";
            tabPage2.Controls.Add(webBrowser1);
        }

        /// <summary>
        /// Set in FormEnv_Load to a "manual" folder under Environment.CurrentDirectory, so it
        /// follows the working directory at load time; tabControl1_Click builds the manual and
        /// licence file paths from it.
        /// </summary>
        private string ManualPath;

        private void FormEnv_Load(object sender, EventArgs e)
        {
            Text = KsFunc.ThisAppName() + " - " + Resources.Settings;

            // Restores the bounds that FormEnv_FormClosed saved the last time the window closed.
            base.Top = ClassTeldaZo.C_Ks102.EnvTop;
            base.Left = ClassTeldaZo.C_Ks102.EnvLeft;
            base.Width = ClassTeldaZo.C_Ks102.EnvWidth;
            base.Height = ClassTeldaZo.C_Ks102.EnvHeight;

            checkBoxDirectCreate.Checked = ClassTeldaZo.C_Ks102.IsDirectCreate;
            checkBoxCheckAutomaticUpdates.Checked = ClassTeldaZo.C_Ks102.AutomaticUpdates;
            checkBoxInstalledAutomatically.Checked = ClassTeldaZo.C_Ks102.InstalledAutomatically;
            // The check box shows the inverse of UseMakeIso2: checked means UseMakeIso2 is false.
            // checkBoxMakeIso1_CheckedChanged inverts it back when the box changes.
            checkBoxMakeIso1.Checked = !ClassTeldaZo.C_Ks102.UseMakeIso2;
            checkBoxNotifyDifferentPwd.Checked = ClassTeldaZo.C_Ks102.NotifyDifferentPwd;

            buttonCheckUpdate.Text = Resources.Check_update;

            label7ZipPath.Text = ClassTeldaZo.C_Ks102.SevenZipPath;

            // Setting a radio button's Checked here raises its CheckedChanged handler, which
            // writes the same ArcFileType back to the settings.
            ReadFileType();

            SetCultureColor(ClassTeldaZo.C_Ks102.ThisCulture);

            ManualPath = Environment.CurrentDirectory + Path.DirectorySeparatorChar + "manual";

            // Passing true applies the theme colours even when the theme has not changed. The form
            // is then shown before buttonDefault.Focus, because a control can only take focus once
            // it is visible.
            SetTheme(true);
            Show();

            buttonDefault.Focus();
        }

        /// <summary>
        /// Enables ISO and Zip always, and the four 7-Zip formats only when Check7ZipExist reports
        /// the executable. The path label turns cyan or pink to match. Then the radio button for
        /// the stored ArcFileType is checked, even if that button was just disabled. A stored value
        /// outside the six cases leaves the current selection as it is.
        /// </summary>
        private void ReadFileType()
        {
            bool exist = ClassTeldaZo.Check7ZipExist();

            radioButtonISO.Enabled = true;
            radioButtonZip.Enabled = true;
            radioButtonZip7.Enabled = exist;
            radioButtonEncZip7.Enabled = exist;
            radioButton7z.Enabled = exist;
            radioButtonEnc7z.Enabled = exist;

            if (exist)
            {
                label7ZipPath.BackColor = Color.Cyan;
            }
            else
            {
                label7ZipPath.BackColor = Color.Pink;
            }

            switch (ClassTeldaZo.C_Ks102.ArcFileType)
            {
                case ClassTeldaZo.ArchiveFileType.Iso:
                    radioButtonISO.Checked = true;
                    break;
                case ClassTeldaZo.ArchiveFileType.Zip:
                    radioButtonZip.Checked = true;
                    break;
                case ClassTeldaZo.ArchiveFileType.Zip_7:
                    radioButtonZip7.Checked = true;
                    break;
                case ClassTeldaZo.ArchiveFileType.EncZip_7:
                    radioButtonEncZip7.Checked = true;
                    break;
                case ClassTeldaZo.ArchiveFileType._7z:
                    radioButton7z.Checked = true;
                    break;
                case ClassTeldaZo.ArchiveFileType.Enc7z:
                    radioButtonEnc7z.Checked = true;
                    break;
            }
        }

        /// <summary>
        /// Gives the label of the active culture the theme's PositionColor and makes the other
        /// label transparent. Any culture other than "ja" highlights the English label.
        /// labelCulture_MouseLeave also calls this to clear a hover colour.
        /// </summary>
        private void SetCultureColor(string culture)
        {
            Color positionColor = ClassTeldaZo.C_Theme.PositionColor;
            if (culture == "ja")
            {
                label_en.BackColor = Color.Transparent;
                label_ja.BackColor = positionColor;
            }
            else
            {
                label_en.BackColor = positionColor;
                label_ja.BackColor = Color.Transparent;
            }
        }

        /// <summary>
        /// Only the window bounds and these three check boxes are copied here; the other settings
        /// were stored by their change handlers. checkBoxCheckAutomaticUpdates has no change
        /// handler, so this is the only place its value is saved. WriteXml then persists
        /// everything.
        /// </summary>
        private void FormEnv_FormClosed(object sender, FormClosedEventArgs e)
        {
            ClassTeldaZo.C_Ks102.EnvTop = base.Top;
            ClassTeldaZo.C_Ks102.EnvLeft = base.Left;
            ClassTeldaZo.C_Ks102.EnvWidth = base.Width;
            ClassTeldaZo.C_Ks102.EnvHeight = base.Height;

            ClassTeldaZo.C_Ks102.IsDirectCreate = checkBoxDirectCreate.Checked;
            ClassTeldaZo.C_Ks102.AutomaticUpdates = checkBoxCheckAutomaticUpdates.Checked;
            ClassTeldaZo.C_Ks102.InstalledAutomatically = checkBoxInstalledAutomatically.Checked;

            ClassTeldaZo.C_Ks102.WriteXml(null, null);
        }

        private void FormEnv_Resize(object sender, EventArgs e)
        {
            AdjustLayout();
        }

        /// <summary>
        /// Positions the controls from the form's current size. For example, with Width 600 and
        /// panel1.Width 400, panel1.Left = (600 - 400) / 2 - 20 = 80 and tabControl1.Width = 562.
        /// label_ja sits at 521 and label_en at 485, so the Japanese label is 36 pixels to the
        /// right of the English one.
        /// </summary>
        private void AdjustLayout()
        {
            panel1.Left = (Width - panel1.Width) / 2 - 20;
            panel1.Height = Height - 100;

            tabControl1.Width = Width - 38;
            tabControl1.Height = Height - 65;

            label_ja.Left = Width - 79;
            label_en.Left = Width - 115;

            Application.DoEvents();
        }

        /// <summary>
        /// Lays out once the form is first displayed at its restored size; FormEnv_Resize handles
        /// later size changes.
        /// </summary>
        private void FormEnv_Shown(object sender, EventArgs e)
        {
            AdjustLayout();
        }

        /// <summary>
        /// Tab content is loaded on Click, so it is reloaded each time the user clicks a tab
        /// header, and only for tabPage2, tabPage3 and tabPage4.
        /// </summary>
        private void tabControl1_Click(object sender, EventArgs e)
        {
            string fname;
            if (tabControl1.SelectedTab == tabPage2)
            {
                if (ClassTeldaZo.C_Ks102.ThisCulture == "ja")
                {
                    fname = ManualPath + Path.DirectorySeparatorChar + "instructions-ja.html";
                }
                else
                {
                    fname = ManualPath + Path.DirectorySeparatorChar + "instructions-en.html";
                }
                webBrowser1.Navigate(fname);
            }
            else if (tabControl1.SelectedTab == tabPage3)
            {
                fname = ManualPath + Path.DirectorySeparatorChar + "eula.txt";
                try
                {
                    using (StreamReader sr = new StreamReader(fname, Encoding.UTF8))
                    {
                        textBoxLicence.Text = sr.ReadToEnd();
                        // Line endings are normalised in two steps: CRLF first becomes LF, then
                        // every LF becomes CRLF, so the multi-line TextBox breaks lines correctly
                        // for both kinds of file. Skipping the first step would turn each CRLF
                        // into CR CR LF.
                        textBoxLicence.Text = textBoxLicence.Text.Replace("\r\n", "\n");
                        textBoxLicence.Text = textBoxLicence.Text.Replace("\n", "\r\n");
                    };
                }
                catch (Exception)
                {
                    // Any failure to open or read the licence file shows a generic error text in
                    // place of the licence.
                    textBoxLicence.Text = Resources.An_unexpected_error_has_occurred;
                }
            }
            else if (tabControl1.SelectedTab == tabPage4)
            {
                if (MsgBox.ShowDialog(Resources.Browse_to_the_TeldaZohiver_page, this.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
                {
                    string url;
                    if (ClassTeldaZo.C_Ks102.ThisCulture == "ja")
                    {
                        url = "https://www.softhouse.example/soft/teldazo/donate_teldazo-ja.html";
                    }
                    else
                    {
                        url = "https://www.softhouse.example/soft/teldazo/donate_teldazo-en.html";
                    }
                    try
                    {
                        KsFunc.WebBrowsing(url);
                    }
                    catch (Exception ex)
                    {
                        ClassTeldaZo.C_KsLog.WriteLog(ex);
                        MsgBox.ShowDialog(Resources.Failed_to_launch_the_browser, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                // Returns to the first tab whether the user chose OK or Cancel, so this tab acts
                // as a button and never stays selected.
                tabControl1.SelectedTab = tabPage1;
            }
        }

        /// <summary>
        /// The button is disabled and relabelled, and DoEvents repaints it before the blocking
        /// download call that runs on the UI thread with 10000 as its wait argument. CheckUpdateInf
        /// then shows or hides the main form's update label and shows a brief notice, and the
        /// button is restored afterwards.
        /// </summary>
        private void buttonCheckUpdate_Click(object sender, EventArgs e)
        {
            buttonCheckUpdate.Enabled = false;
            buttonCheckUpdate.Text = Resources.Checking_update;
            Application.DoEvents();

            KsUpdate.ExecDownloadInfWaitForExit(10000);
            if (KsUpdate.CheckUpdateInf())
            {
                ClassTeldaZo.F_Main.labelUpdateInf.Visible = true;
                FormInf.Show(Resources.An_update, MessageBoxIcon.Information, 1500);
            }
            else
            {
                ClassTeldaZo.F_Main.labelUpdateInf.Visible = false;
                FormInf.Show(Resources.No_update, MessageBoxIcon.Information, 1500);
            }
            buttonCheckUpdate.Text = Resources.Check_update;
            buttonCheckUpdate.Enabled = true;
            Application.DoEvents();
        }

        /// <summary>
        /// Passing false re-applies colours only when C_Theme reports a theme change.
        /// </summary>
        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetTheme(false);
        }

        /// <summary>
        /// GetAppsUseLightTheme refreshes C_Theme before IsChanged is read. The non-short-circuit |
        /// evaluates both operands, which gives the same result as || for bools. Only the form, the
        /// tab pages and a few controls are recoloured.
        /// </summary>
        private void SetTheme(bool isFirstTime)
        {
            ClassTeldaZo.C_Theme.GetAppsUseLightTheme();
            if (ClassTeldaZo.C_Theme.IsChanged | isFirstTime)
            {
                BackColor = ClassTeldaZo.C_Theme.FormBackColorLightBlue;

                tabPage1.BackColor = ClassTeldaZo.C_Theme.DisplayBackColor;
                tabPage2.BackColor = tabPage1.BackColor;
                tabPage3.BackColor = tabPage1.BackColor;
                tabPage4.BackColor = tabPage1.BackColor;
                tabPage5.BackColor = tabPage1.BackColor;

                checkBoxDirectCreate.ForeColor = ClassTeldaZo.C_Theme.DisplayForeColor;

                label_en.ForeColor = checkBoxDirectCreate.ForeColor;
                label_ja.ForeColor = checkBoxDirectCreate.ForeColor;

                buttonCheckUpdate.ForeColor = checkBoxDirectCreate.ForeColor;
            }
        }

        /// <summary>
        /// Opens the log file chosen from the EnvPath folder in notepad; Cancel returns before any
        /// process starts.
        /// </summary>
        private void buttonLogFile_Click(object sender, EventArgs e)
        {
            openFileDialog1.Multiselect = false;
            openFileDialog1.Title = Resources.LogFile;
            openFileDialog1.InitialDirectory = ClassTeldaZo.EnvPath();
            openFileDialog1.Filter = "Log files (*.log)|*.log|All files (*.*)|*.*";
            openFileDialog1.CheckFileExists = true;
            openFileDialog1.FileName = "";
            if (openFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                openFileDialog1.Dispose();
                return;
            }

            ProcessStartInfo psInfo = new ProcessStartInfo();
            psInfo.FileName = "notepad";
            psInfo.Arguments = openFileDialog1.FileName;

            openFileDialog1.Dispose();

            Process.Start(psInfo);
        }

        /// <summary>
        /// The culture code is the label name after its first six characters, so "label_ja" gives
        /// "ja" and "label_en" gives "en". After OK, closing this form runs FormEnv_FormClosed,
        /// which saves the settings through WriteXml before the main form closes and the
        /// application restarts. Cancel changes nothing.
        /// </summary>
        private void labelCulture_Click(object sender, EventArgs e)
        {
            if (MsgBox.ShowDialog(Resources.Please_reboot_to_change_the_language, this.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
            {
                Label lab = (Label)sender;
                ClassTeldaZo.C_Ks102.ThisCulture = lab.Name.Substring(6);
            
                SetCultureColor(lab.Name.Substring(6));

                Close();
                ClassTeldaZo.F_Main.Close();
                Application.Restart();
            }
        }

        /// <summary>
        /// Stored at once, and stored again in FormEnv_FormClosed.
        /// </summary>
        private void checkBoxDirectCreate_CheckedChanged(object sender, EventArgs e)
        {
            ClassTeldaZo.C_Ks102.IsDirectCreate = checkBoxDirectCreate.Checked;
        }

        /// <summary>
        /// Builds a 32-character password by taking one character from stRand at each index
        /// returned by ksrandom.Next(). It converts the password to bytes, encrypts them with
        /// KsCrypt using bytes 512 to 543 of the ptest resource, and writes only the encrypted
        /// bytes to the chosen file.
        /// </summary>
        private void buttonCreateKeyFile_Click(object sender, EventArgs e)
        {
            saveFileDialog1.Title = Resources.Save_to_file;
            saveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            saveFileDialog1.Filter = "setting files (*.pwd)|*.pwd|All files (*.*)|*.*";
            saveFileDialog1.FileName = "NoTitle.pwd";
            if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                saveFileDialog1.Dispose();
                return;
            }
            //出力先のファイルなど
            string outPath = saveFileDialog1.FileName;
            saveFileDialog1.Dispose();

            //ランダムなパス名を作成して、暗号化して保存する
            string stRand = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz!#$%'()*+,-./:;=?@[\\]^_{}";
            // stRand holds 77 characters (upper and lower case letters plus 25 symbols, no
            // digits), so Substring(ksrandom.Next(), 1) needs every value to fall between 0 and
            // 76.
            KsFunc.KsRandom ksrandom = new KsFunc.KsRandom(0, stRand.Length);
            string passWord = string.Empty;
            int passLen = 32;
            byte[] passWordByte = new byte[32];
            for (int i = 0; i < passLen; i++)
            {
                passWord += stRand.Substring(ksrandom.Next(), 1);
            }
            passWordByte = KsFunc.ToBytes(passWord);

            KsCrypt ksCrypt = new KsCrypt();
            byte[] retBytes = ksCrypt.Encrypt(passWordByte, KsFunc.SubBytes(Resources.ptest, 512, 543));

            // Resets the attributes to Normal first, so that a read-only file can be deleted
            // before it is recreated.
            if (File.Exists(outPath))
            {
                FileInfo fi = new System.IO.FileInfo(outPath);
                fi.Attributes = FileAttributes.Normal;
                File.Delete(outPath);
            }
            //BinaryWriterを作成する
            System.IO.BinaryWriter bw = new System.IO.BinaryWriter(new System.IO.FileStream(outPath, System.IO.FileMode.Create));
            //バイト型配列を書き込む
            bw.Write(retBytes);
            //閉じる
            bw.Close();
            bw.Dispose();

            // FormCreatedKey receives the plain-text password for display; the local copy is
            // cleared before the dialog opens.
            FormCreatedKey f = new FormCreatedKey();
            f.NewKey = passWord;
            passWord = string.Empty;
            f.ShowDialog();
            f.Dispose();
        }

        /// <summary>
        /// Collects up to four log files into a zip chosen by the user: the application log and the
        /// KsReplace_dll log, each for the current month and for the month given by
        /// TheLastDayOfLastMonth. The month appears as a yyyyMM suffix on each file name.
        /// </summary>
        private void buttonCreateZipFile_Click(object sender, EventArgs e)
        {
            saveFileDialog1.Title = Resources.Save_to_file;
            saveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            saveFileDialog1.Filter = "zip files (*.zip)|*.zip";
            saveFileDialog1.FileName = "TeldaZoLog.zip";
            if (saveFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                saveFileDialog1.Dispose();
                return;
            }
            //出力先ファイルのパス。適当に。
            string outputFile = saveFileDialog1.FileName;
            saveFileDialog1.Dispose();

            StringBuilder sb = new StringBuilder();
            
            // The array size matches the four path blocks below; a new log source means enlarging
            // it.
            string[] files = new string[4];

            sb.Clear();
            sb.Append(ClassTeldaZo.EnvPath());
            sb.Append(Path.DirectorySeparatorChar);
            sb.Append(ClassTeldaZo.C_KsLog.LogFileName + "_"); // the name KsLog writes them with
            sb.Append(DateTime.Now.ToString("yyyyMM"));
            sb.Append(".log");
            files[0] = sb.ToString();

            sb.Clear();
            sb.Append(ClassTeldaZo.EnvPath());
            sb.Append(Path.DirectorySeparatorChar);
            sb.Append(ClassTeldaZo.C_KsLog.LogFileName + "_"); // the name KsLog writes them with
            sb.Append(KsFunc.TheLastDayOfLastMonth(DateTime.Now).ToString("yyyyMM"));
            sb.Append(".log");
            files[1] = sb.ToString();

            sb.Clear();
            sb.Append(ClassTeldaZo.EnvPath());
            sb.Append(Path.DirectorySeparatorChar);
            sb.Append("KsReplace_dll_");
            sb.Append(DateTime.Now.ToString("yyyyMM"));
            sb.Append(".log");
            files[2] = sb.ToString();

            sb.Clear();
            sb.Append(ClassTeldaZo.EnvPath());
            sb.Append(Path.DirectorySeparatorChar);
            sb.Append("KsReplace_dll_");
            sb.Append(KsFunc.TheLastDayOfLastMonth(DateTime.Now).ToString("yyyyMM"));
            sb.Append(".log");
            files[3] = sb.ToString();

            // Only files that exist are copied into the temporary folder, so missing months are
            // skipped, and if none exist the zip is created empty.
            string tempName = KsFunc.MakeTempFolder();
            foreach (var f in files)
            {
                if (File.Exists(f))
                {
                    //ファイルのコピー（同じファイル名が存在している場合は、常に上書きする）
                    File.Copy(f, Path.Combine(tempName, Path.GetFileName(f)), true);
                }
            }

            //すでにファイルがある場合は上書きする
            if (File.Exists(outputFile))
            {
                // ZipFile.CreateFromDirectory throws if the target file already exists, so any
                // earlier file is removed first.
                File.Delete(outputFile);
            }

            // ZIP圧縮
            ZipFile.CreateFromDirectory(tempName, outputFile);
            // Removes the temporary folder and its copies once the zip has been written.
            KsFunc.DeleteDirectoryWithFile(tempName, true);
        }

        private void checkBoxInstalledAutomatically_CheckedChanged(object sender, EventArgs e)
        {
            ClassTeldaZo.C_Ks102.InstalledAutomatically = checkBoxInstalledAutomatically.Checked;
        }

        private void checkBoxMakeIso1_CheckedChanged(object sender, EventArgs e)
        {
            // Checked maps to UseMakeIso2 = false, the reverse of the mapping set up in
            // FormEnv_Load.
            ClassTeldaZo.C_Ks102.UseMakeIso2 = !checkBoxMakeIso1.Checked;
        }

        /// <summary>
        /// CheckedChanged fires on both the button being checked and the one being unchecked, so
        /// each radio handler writes ArcFileType only when its own button is now checked.
        /// </summary>
        private void radioButtonISO_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonISO.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Iso;
            }
        }

        private void radioButtonZip_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonZip.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Zip;
            }
        }

        private void radioButtonZip7_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonZip7.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Zip_7;
            }
        }

        private void radioButtonEncZip7_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonEncZip7.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.EncZip_7;
            }
        }

        private void radioButton7z_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButton7z.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType._7z;
            }
        }

        private void radioButtonEnc7z_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonEnc7z.Checked)
            {
                ClassTeldaZo.C_Ks102.ArcFileType = ClassTeldaZo.ArchiveFileType.Enc7z;
            }
        }

        private void buttonDefault_Click(object sender, EventArgs e)
        {
            // Resets the path to a fixed default, then ReadFileType checks again whether 7-Zip is
            // present and enables the formats to match.
            ClassTeldaZo.C_Ks102.SevenZipPath = "C:\\Program Files\\7-Zip\\7z.exe";
            label7ZipPath.Text = ClassTeldaZo.C_Ks102.SevenZipPath;

            ReadFileType();
        }

        /// <summary>
        /// The filter only lists 7z.exe. Cancel keeps the current path; otherwise the chosen path
        /// is stored and the format buttons are re-evaluated.
        /// </summary>
        private void buttonBrowse7Zip_Click(object sender, EventArgs e)
        {
            openFileDialog1.Multiselect = false;
            openFileDialog1.Title = "7-Zip (7z.exe)";
            openFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            openFileDialog1.Filter = "7-Zip|7z.exe";
            openFileDialog1.CheckFileExists = true;
            openFileDialog1.FileName = "";
            if (openFileDialog1.ShowDialog() == DialogResult.Cancel)
            {
                openFileDialog1.Dispose();
                return;
            }

            ClassTeldaZo.C_Ks102.SevenZipPath = openFileDialog1.FileName;
            label7ZipPath.Text = ClassTeldaZo.C_Ks102.SevenZipPath;

            openFileDialog1.Dispose();

            ReadFileType();
        }

        private void checkBoxNotifyDifferentPwd_CheckedChanged(object sender, EventArgs e)
        {
            // Stored as soon as the box changes; FormEnv_FormClosed does not copy this value
            // again.
            ClassTeldaZo.C_Ks102.NotifyDifferentPwd = checkBoxNotifyDifferentPwd.Checked;
        }

        /// <summary>
        /// Gives a hover colour only to the label that is not the active culture, so the
        /// highlighted active label keeps its colour; labelCulture_MouseLeave restores both labels
        /// through SetCultureColor.
        /// </summary>
        private void labelCulture_MouseEnter(object sender, EventArgs e)
        {
            Label lab = (Label)sender;
            if (ClassTeldaZo.C_Ks102.ThisCulture == lab.Name.Substring(6))
            {
                return;
            }
            lab.BackColor = Color.MistyRose;
            Application.DoEvents();
        }

        private void labelCulture_MouseLeave(object sender, EventArgs e)
        {
            SetCultureColor(ClassTeldaZo.C_Ks102.ThisCulture);
            Application.DoEvents();
        }
    }
}

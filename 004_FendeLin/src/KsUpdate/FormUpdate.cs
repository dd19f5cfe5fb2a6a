/*
 * Downloads an update installer and launches it, showing progress as a percentage. On Shown,
 * GetUpdateFileName reads the update-information XML and takes the url and size from the first row
 * whose flg is '*'. If ClassKsUpdate.InstalledAutomatically is false, the form only offers to open
 * the update page in a browser and then exits. Otherwise it deletes any old copy of the installer
 * under ClassKsUpdate.EnvPath and starts an asynchronous download there. Progress events update
 * the label and bar. The finished event starts the saved file elevated with "/silent" and then
 * exits, and Cancel asks the downloader to stop.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace FendeLin.KsUpdate
{
    public class FormUpdate : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button buttonC;
        private System.Windows.Forms.ProgressBar progressBar1;
        private System.Windows.Forms.Label label1;

        /// <summary>
        /// Captured once. A parent culture name starting with "ja" selects the Japanese texts, both
        /// here and in FormUpdate_Shown.
        /// </summary>
        private readonly CultureInfo CurCulture;

        private string UpdateFileName = string.Empty;
        private string UpdateFileUrl = string.Empty;
        /// <summary>
        /// Expected byte count from the info file's size column, used as the divisor for the
        /// progress percentage.
        /// </summary>
        private long FileSize = 0;
        /// <summary>
        /// Set to EnvPath plus the last URL segment. It is both the download target and the file
        /// that ExecUpdate starts.
        /// </summary>
        private string SavedUpdateFileFullName = string.Empty;

        // Asynchronous Download class instance
        private KsDownloadUrlAsync ksDlUrlAsync;

        /// <summary>
        /// Last percentage shown. The UI is touched only when the whole-number percentage changes.
        /// </summary>
        private int LastPercent = 0;

        private string DownloadingText;

        public FormUpdate()
        {
            InitializeComponent();

            CurCulture = CultureInfo.CurrentCulture;

            Text = KsFunc.ThisAppName() + " Ver." + KsFunc.ThisAssemblyVersion();

            if (CurCulture.Parent.Name.StartsWith("ja"))
            {
                DownloadingText = "ダウンロード中...";
            }
            else
            {
                DownloadingText = "Downloading...";
            }
            label1.Text = DownloadingText;

            progressBar1.Value = 0;
            progressBar1.Minimum = 0;
            progressBar1.Maximum = 100;
            Application.DoEvents();
        }

        private void ksDlUrlAsync_DownloadProgress(object sender, DownloadProgressEventArgs e)
        {
            // The product is computed in long arithmetic before truncating division. For example,
            // 2,500,000 bytes of a 10,000,000 size gives 25. The value is capped at 100 because
            // the bytes received can exceed the size stated in the info file.
            var DlPercent = (int)((e.FileLength * 100) / FileSize);
            if (DlPercent > 100)
            {
                DlPercent = 100;
            }

            if (LastPercent != DlPercent)
            {
                LastPercent = DlPercent;
                label1.Text = DownloadingText + " " + DlPercent.ToString() + "%";
                progressBar1.Value = DlPercent;
                Application.DoEvents();
            }
        }

        /// <summary>
        /// The installer is started before the exit, and its process keeps running after this
        /// application closes.
        /// </summary>
        private void ksDlUrlAsync_DownloadFinished(object sender, DownloadFinishedEventArgs e)
        {
            ExecUpdate();
            Close();
            Application.Exit();
        }

        private void ExecUpdate()
        {
            var psi = new ProcessStartInfo();
            psi.FileName = SavedUpdateFileFullName;
            psi.UseShellExecute = true;
            psi.Arguments = "/silent";
            // The RunAs verb requires UseShellExecute to be true, and it asks Windows to start the
            // file with elevated rights.
            psi.Verb = "RunAs";

            try
            {
                Process.Start(psi);
            }
            catch (Exception ex)
            {
                // Process.Start throws here if, for example, the user declines the elevation
                // prompt. Only the log records the failure.
                ClassKsUpdate.C_KsLog.WriteLog(@"Update is failed: " + ex.Message, "", "");
                Close();
                Application.Exit();
                return;
            }

            ClassKsUpdate.C_KsLog.WriteLog(@"Process Start For Update: " + SavedUpdateFileFullName, "", "");
        }

        private void FormUpdate_Shown(object sender, EventArgs e)
        {
            // Must run first, because both branches below use UpdateFileUrl and
            // SavedUpdateFileFullName.
            GetUpdateFileName();
            if (!ClassKsUpdate.InstalledAutomatically)
            {
                string Mes;
                if (CurCulture.Parent.Name.StartsWith("ja"))
                {
                    Mes = @"アップデートページをブラウザーで表示します。よろしいでしょうか。";
                }
                else
                {
                    Mes = @"Browse to the Update page.Is that all right?";
                }

                if (MsgBox.ShowDialog(Mes, 
                                      Text,
                                      MessageBoxButtons.OKCancel,
                                      MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.OK)
                {
                    // The page address is the file URL with ".html" appended, so ".../setup.exe"
                    // becomes ".../setup.exe.html".
                    KsFunc.WebBrowsing(UpdateFileUrl + ".html");
                }

                Close();
                Application.Exit();
                return;
            }

            // A stale copy is removed before downloading. If it is locked or access is denied, the
            // update stops after logging.
            if (File.Exists(SavedUpdateFileFullName))
            {
                try
                {
                    File.Delete(SavedUpdateFileFullName);
                }
                catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
                {
                    ClassKsUpdate.C_KsLog.WriteLog(@"Update is failed: " + ex.Message, "", "");
                    Close();
                    Application.Exit();
                    return;
                }
            }

            // Reset to zero so the first progress event that reaches 1% updates the display.
            LastPercent = 0;

            ksDlUrlAsync = new KsDownloadUrlAsync();
            ksDlUrlAsync.CopyProgressInfo.DownloadProgressEvent += new DownloadProgressEventHandler(
                                                                         ksDlUrlAsync_DownloadProgress);

            ksDlUrlAsync.CopyProgressInfo.DownloadFinishedEvent += new DownloadFinishedEventHandler(
                                                             ksDlUrlAsync_DownloadFinished);

            ksDlUrlAsync.Url = UpdateFileUrl;
            ksDlUrlAsync.SaveFileName = SavedUpdateFileFullName;
            ksDlUrlAsync.Timeout = 300;

            // Returns at once. The rest of the flow continues in the progress and finished
            // handlers.
            ksDlUrlAsync.DownloadFileAsync();

            Application.DoEvents();
        }

        /// <summary>
        /// If the file is missing or no row has flg '*', the method returns with the URL empty and
        /// the size 0.
        /// </summary>
        private void GetUpdateFileName()
        {
            FileSize = 0;
            UpdateFileName = string.Empty;
            UpdateFileUrl = string.Empty;

            if (!File.Exists(ClassKsUpdate.UpdateInfPath))
            {
                return;
            }

            var sr = new StreamReader(ClassKsUpdate.UpdateInfPath, Encoding.UTF8);
            var dt = new DataTable("update_inf");
            // The columns are declared before ReadXml so the row elements load into these four
            // fields.
            dt.Columns.Add("flg");
            dt.Columns.Add("version");
            dt.Columns.Add("url");
            dt.Columns.Add("size");
            dt.Clear();// clears tables before using

            var dv = dt.DefaultView;

            // DTD processing is prohibited and no resolver is set, so the reader processes no DTD
            // and resolves no external resources.
            using (var xr = XmlReader.Create(sr, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                dt.ReadXml(xr);
            }
            sr.Close();
            sr.Dispose();

            // Retrieving values using DataView
            dv.RowFilter = "flg = '*'";
            if (dv.Count == 0)
            {
                return;
            }

            // Only the first flagged row is used.
            var drv = dv[0];
            UpdateFileUrl = KsFunc.NVL(drv["url"], string.Empty);
            FileSize = KsFunc.NVL(drv["size"], 0L);

            dv.Dispose();
            dt.Dispose();

            if (!string.IsNullOrEmpty(UpdateFileUrl))
            {
                // The file name is the text after the last '/', so "a/b/setup.exe" gives
                // "setup.exe". A URL with no '/' gives -1 + 1 = 0, which keeps the whole string.
                UpdateFileName = UpdateFileUrl.Substring(UpdateFileUrl.LastIndexOf('/') + 1);
                SavedUpdateFileFullName = KsFunc.AddDirectorySeparatorChar(ClassKsUpdate.EnvPath) + UpdateFileName;
            }
        }

        private void buttonC_Click(object sender, EventArgs e)
        {
            // The downloader is null until FormUpdate_Shown reaches the download step, so an early
            // click does nothing.
            if (ksDlUrlAsync != null)
            {
                ksDlUrlAsync.Cancel();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(
                                                                          typeof(FormUpdate));

            buttonC = new System.Windows.Forms.Button();
            progressBar1 = new System.Windows.Forms.ProgressBar();
            label1 = new System.Windows.Forms.Label();

            SuspendLayout();

            buttonC.Font = new System.Drawing.Font("Yu Gothic UI",
                                                   12,
                                                   System.Drawing.FontStyle.Regular,
                                                   System.Drawing.GraphicsUnit.Point);
            buttonC.Location = new System.Drawing.Point(389, 49);
            buttonC.Name = "buttonC";
            buttonC.Size = new System.Drawing.Size(107, 45);
            buttonC.TabIndex = 7;
            buttonC.Text = "Cancel";
            buttonC.UseVisualStyleBackColor = true;
            buttonC.Click += new System.EventHandler(buttonC_Click);
            //
            // progressBar1
            //
            progressBar1.Location = new System.Drawing.Point(12, 33);
            progressBar1.Name = "progressBar1";
            progressBar1.Size = new System.Drawing.Size(484, 10);
            progressBar1.TabIndex = 5;
            //
            // label1
            //
            label1.AutoSize = true;
            label1.Font = new System.Drawing.Font("Yu Gothic UI",
                                                  12,
                                                  System.Drawing.FontStyle.Regular,
                                                  System.Drawing.GraphicsUnit.Point);
            label1.Location = new System.Drawing.Point(12, 9);
            label1.Name = "label1";
            label1.Size = new System.Drawing.Size(52, 21);
            label1.TabIndex = 6;
            label1.Text = "label1";
            //
            // FormUpdate
            //
            AutoScaleDimensions = new System.Drawing.SizeF(7.0f, 15.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.FromArgb(192, 192, 255);
            ClientSize = new System.Drawing.Size(509, 103);
            ControlBox = false;
            Controls.Add(buttonC);
            Controls.Add(progressBar1);
            Controls.Add(label1);
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            Name = "FormUpdate";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "FormMain";
            Shown += new System.EventHandler(FormUpdate_Shown);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}

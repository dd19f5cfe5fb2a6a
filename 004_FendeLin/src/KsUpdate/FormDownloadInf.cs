/*
 * Hidden helper form that refreshes the local update-information file. When shown, it deletes any
 * existing file at ClassKsUpdate.UpdateInfPath, trying up to five times one second apart. If every
 * attempt fails, it logs the last error and exits. Otherwise it starts an asynchronous download
 * from ClassKsUpdate.Url into that same path, and the finished event then ends the application.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Threading;

namespace FendeLin.KsUpdate
{
    public class FormDownloadInf : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        public FormDownloadInf()
        {
            InitializeComponent();
            // Minimized at construction so the form stays out of sight; it has no controls and
            // only drives the download.
            WindowState = FormWindowState.Minimized;
        }

        private KsDownloadUrlAsync ksDlUrlAsync;

        /// <summary>
        /// Raised by the downloader when the download ends. It exits the whole application, so
        /// nothing else runs in this process after the download.
        /// </summary>
        private void ksDlUrlAsync_DownloadFinished(object sender, DownloadFinishedEventArgs e)
        {
            Close();
            Application.Exit();
            Top = -200;
        }

        private void FormDownloadInf_Shown(object sender, EventArgs e)
        {
            string EMessage = string.Empty;
            if (File.Exists(ClassKsUpdate.UpdateInfPath))
            {
                // i counts failed attempts, and 9 marks success because the loop can only reach 5
                // by failing. For example, two failures then a success give i = 0, 1, 2, then 9,
                // and the loop stops.
                int i = 0;
                while (i < 5)
                {
                    try
                    {
                        File.Delete(ClassKsUpdate.UpdateInfPath);
                        i = 9;
                    }
                    catch (Exception err)
                    {
                        // Each failure overwrites EMessage, so only the last error reaches the
                        // log.
                        EMessage = err.Message;
                        Thread.Sleep(1000);
                        ++i;
                    }
                }

                // After five failures i is exactly 5, so the old file is still present and no
                // download starts.
                if (i != 9)
                {
                    ClassKsUpdate.C_KsLog.WriteLog("", EMessage, "");
                    Close();
                    Application.Exit();
                    return;
                }
            }

            ksDlUrlAsync = new KsDownloadUrlAsync();
            // The handler is attached before DownloadFileAsync starts the transfer.
            ksDlUrlAsync.CopyProgressInfo.DownloadFinishedEvent += new DownloadFinishedEventHandler(
                                                             ksDlUrlAsync_DownloadFinished);

            ksDlUrlAsync.Url = ClassKsUpdate.Url;
            ksDlUrlAsync.SaveFileName = ClassKsUpdate.UpdateInfPath;
            ksDlUrlAsync.Timeout = 300;

            ksDlUrlAsync.DownloadFileAsync();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDownloadInf));
            SuspendLayout();
            AutoScaleDimensions = new System.Drawing.SizeF(7.0f, 15.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(260, 55);
            ControlBox = false;
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            Name = "FormDownloadInf";
            Text = "FormDownloadInf";
            Shown += new System.EventHandler(FormDownloadInf_Shown);
            ResumeLayout(false);
        }
    }
}

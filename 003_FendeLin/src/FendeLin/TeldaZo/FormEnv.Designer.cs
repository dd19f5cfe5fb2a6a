namespace FendeLin.TeldaZo
{
    partial class FormEnv
    {
        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.CheckBox checkBoxDirectCreate;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage4;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox checkBoxCheckAutomaticUpdates;
        private System.Windows.Forms.Button buttonCheckUpdate;
        private System.Windows.Forms.TabPage tabPage5;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.Button buttonLogFile;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.TextBox textBoxLicence;
        private System.Windows.Forms.CheckBox checkBoxInstalledAutomatically;
        private System.Windows.Forms.Label label_ja;
        private System.Windows.Forms.Label label_en;
        private System.Windows.Forms.Button buttonCreateZipFile;
        private System.Windows.Forms.Button buttonCreateKeyFile;
        private System.Windows.Forms.GroupBox groupBoxFormatSelection;
        private System.Windows.Forms.RadioButton radioButtonZip;
        private System.Windows.Forms.RadioButton radioButtonISO;
        private System.Windows.Forms.RadioButton radioButtonEncZip7;
        private System.Windows.Forms.CheckBox checkBoxMakeIso1;
        private System.Windows.Forms.Label label7ZipPath;
        private System.Windows.Forms.Label label7ZipPathTitle;
        private System.Windows.Forms.Button buttonDefault;
        private System.Windows.Forms.Button buttonBrowse7Zip;
        private System.Windows.Forms.RadioButton radioButtonEnc7z;
        private System.Windows.Forms.RadioButton radioButton7z;
        private System.Windows.Forms.RadioButton radioButtonZip7;
        private System.Windows.Forms.CheckBox checkBoxNotifyDifferentPwd;
        private System.Windows.Forms.Label label2;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージド リソースを破棄する場合は true を指定し、その他の場合は false を指定します。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナーで生成されたコード

        /// <summary>
        /// デザイナー サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEnv));
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.textBoxLicence = new System.Windows.Forms.TextBox();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.label_ja = new System.Windows.Forms.Label();
            this.label_en = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.checkBoxNotifyDifferentPwd = new System.Windows.Forms.CheckBox();
            this.checkBoxMakeIso1 = new System.Windows.Forms.CheckBox();
            this.groupBoxFormatSelection = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.radioButtonEnc7z = new System.Windows.Forms.RadioButton();
            this.radioButton7z = new System.Windows.Forms.RadioButton();
            this.radioButtonZip7 = new System.Windows.Forms.RadioButton();
            this.buttonDefault = new System.Windows.Forms.Button();
            this.buttonBrowse7Zip = new System.Windows.Forms.Button();
            this.label7ZipPath = new System.Windows.Forms.Label();
            this.label7ZipPathTitle = new System.Windows.Forms.Label();
            this.radioButtonEncZip7 = new System.Windows.Forms.RadioButton();
            this.radioButtonZip = new System.Windows.Forms.RadioButton();
            this.radioButtonISO = new System.Windows.Forms.RadioButton();
            this.checkBoxInstalledAutomatically = new System.Windows.Forms.CheckBox();
            this.buttonLogFile = new System.Windows.Forms.Button();
            this.buttonCheckUpdate = new System.Windows.Forms.Button();
            this.checkBoxCheckAutomaticUpdates = new System.Windows.Forms.CheckBox();
            this.checkBoxDirectCreate = new System.Windows.Forms.CheckBox();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage5 = new System.Windows.Forms.TabPage();
            this.buttonCreateZipFile = new System.Windows.Forms.Button();
            this.buttonCreateKeyFile = new System.Windows.Forms.Button();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.tabPage3.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBoxFormatSelection.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage5.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.textBoxLicence);
            resources.ApplyResources(this.tabPage3, "tabPage3");
            this.tabPage3.Name = "tabPage3";
            // 
            // textBoxLicence
            // 
            resources.ApplyResources(this.textBoxLicence, "textBoxLicence");
            this.textBoxLicence.Name = "textBoxLicence";
            // 
            // tabPage2
            // 
            resources.ApplyResources(this.tabPage2, "tabPage2");
            this.tabPage2.Name = "tabPage2";
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.label_ja);
            this.tabPage1.Controls.Add(this.label_en);
            this.tabPage1.Controls.Add(this.panel1);
            resources.ApplyResources(this.tabPage1, "tabPage1");
            this.tabPage1.Name = "tabPage1";
            // 
            // label_ja
            // 
            resources.ApplyResources(this.label_ja, "label_ja");
            this.label_ja.Name = "label_ja";
            this.label_ja.Click += new System.EventHandler(this.labelCulture_Click);
            this.label_ja.MouseEnter += new System.EventHandler(this.labelCulture_MouseEnter);
            this.label_ja.MouseLeave += new System.EventHandler(this.labelCulture_MouseLeave);
            // 
            // label_en
            // 
            resources.ApplyResources(this.label_en, "label_en");
            this.label_en.Name = "label_en";
            this.label_en.Click += new System.EventHandler(this.labelCulture_Click);
            this.label_en.MouseEnter += new System.EventHandler(this.labelCulture_MouseEnter);
            this.label_en.MouseLeave += new System.EventHandler(this.labelCulture_MouseLeave);
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Controls.Add(this.checkBoxNotifyDifferentPwd);
            this.panel1.Controls.Add(this.checkBoxMakeIso1);
            this.panel1.Controls.Add(this.groupBoxFormatSelection);
            this.panel1.Controls.Add(this.checkBoxInstalledAutomatically);
            this.panel1.Controls.Add(this.buttonLogFile);
            this.panel1.Controls.Add(this.buttonCheckUpdate);
            this.panel1.Controls.Add(this.checkBoxCheckAutomaticUpdates);
            this.panel1.Controls.Add(this.checkBoxDirectCreate);
            this.panel1.Name = "panel1";
            // 
            // checkBoxNotifyDifferentPwd
            // 
            resources.ApplyResources(this.checkBoxNotifyDifferentPwd, "checkBoxNotifyDifferentPwd");
            this.checkBoxNotifyDifferentPwd.Name = "checkBoxNotifyDifferentPwd";
            this.checkBoxNotifyDifferentPwd.UseVisualStyleBackColor = true;
            this.checkBoxNotifyDifferentPwd.CheckedChanged += new System.EventHandler(this.checkBoxNotifyDifferentPwd_CheckedChanged);
            // 
            // checkBoxMakeIso1
            // 
            this.checkBoxMakeIso1.ForeColor = System.Drawing.Color.Black;
            resources.ApplyResources(this.checkBoxMakeIso1, "checkBoxMakeIso1");
            this.checkBoxMakeIso1.Name = "checkBoxMakeIso1";
            this.checkBoxMakeIso1.TabStop = false;
            this.checkBoxMakeIso1.UseVisualStyleBackColor = true;
            this.checkBoxMakeIso1.CheckedChanged += new System.EventHandler(this.checkBoxMakeIso1_CheckedChanged);
            // 
            // groupBoxFormatSelection
            // 
            this.groupBoxFormatSelection.Controls.Add(this.label2);
            this.groupBoxFormatSelection.Controls.Add(this.radioButtonEnc7z);
            this.groupBoxFormatSelection.Controls.Add(this.radioButton7z);
            this.groupBoxFormatSelection.Controls.Add(this.radioButtonZip7);
            this.groupBoxFormatSelection.Controls.Add(this.buttonDefault);
            this.groupBoxFormatSelection.Controls.Add(this.buttonBrowse7Zip);
            this.groupBoxFormatSelection.Controls.Add(this.label7ZipPath);
            this.groupBoxFormatSelection.Controls.Add(this.label7ZipPathTitle);
            this.groupBoxFormatSelection.Controls.Add(this.radioButtonEncZip7);
            this.groupBoxFormatSelection.Controls.Add(this.radioButtonZip);
            this.groupBoxFormatSelection.Controls.Add(this.radioButtonISO);
            resources.ApplyResources(this.groupBoxFormatSelection, "groupBoxFormatSelection");
            this.groupBoxFormatSelection.Name = "groupBoxFormatSelection";
            this.groupBoxFormatSelection.TabStop = false;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // radioButtonEnc7z
            // 
            resources.ApplyResources(this.radioButtonEnc7z, "radioButtonEnc7z");
            this.radioButtonEnc7z.Name = "radioButtonEnc7z";
            this.radioButtonEnc7z.TabStop = true;
            this.radioButtonEnc7z.UseVisualStyleBackColor = true;
            this.radioButtonEnc7z.CheckedChanged += new System.EventHandler(this.radioButtonEnc7z_CheckedChanged);
            // 
            // radioButton7z
            // 
            resources.ApplyResources(this.radioButton7z, "radioButton7z");
            this.radioButton7z.Name = "radioButton7z";
            this.radioButton7z.TabStop = true;
            this.radioButton7z.UseVisualStyleBackColor = true;
            this.radioButton7z.CheckedChanged += new System.EventHandler(this.radioButton7z_CheckedChanged);
            // 
            // radioButtonZip7
            // 
            resources.ApplyResources(this.radioButtonZip7, "radioButtonZip7");
            this.radioButtonZip7.Name = "radioButtonZip7";
            this.radioButtonZip7.TabStop = true;
            this.radioButtonZip7.UseVisualStyleBackColor = true;
            this.radioButtonZip7.CheckedChanged += new System.EventHandler(this.radioButtonZip7_CheckedChanged);
            // 
            // buttonDefault
            // 
            resources.ApplyResources(this.buttonDefault, "buttonDefault");
            this.buttonDefault.Name = "buttonDefault";
            this.buttonDefault.UseVisualStyleBackColor = true;
            this.buttonDefault.Click += new System.EventHandler(this.buttonDefault_Click);
            // 
            // buttonBrowse7Zip
            // 
            resources.ApplyResources(this.buttonBrowse7Zip, "buttonBrowse7Zip");
            this.buttonBrowse7Zip.Name = "buttonBrowse7Zip";
            this.buttonBrowse7Zip.UseVisualStyleBackColor = true;
            this.buttonBrowse7Zip.Click += new System.EventHandler(this.buttonBrowse7Zip_Click);
            // 
            // label7ZipPath
            // 
            this.label7ZipPath.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(192)))));
            resources.ApplyResources(this.label7ZipPath, "label7ZipPath");
            this.label7ZipPath.Name = "label7ZipPath";
            // 
            // label7ZipPathTitle
            // 
            resources.ApplyResources(this.label7ZipPathTitle, "label7ZipPathTitle");
            this.label7ZipPathTitle.Name = "label7ZipPathTitle";
            // 
            // radioButtonEncZip7
            // 
            resources.ApplyResources(this.radioButtonEncZip7, "radioButtonEncZip7");
            this.radioButtonEncZip7.Name = "radioButtonEncZip7";
            this.radioButtonEncZip7.TabStop = true;
            this.radioButtonEncZip7.UseVisualStyleBackColor = true;
            this.radioButtonEncZip7.CheckedChanged += new System.EventHandler(this.radioButtonEncZip7_CheckedChanged);
            // 
            // radioButtonZip
            // 
            resources.ApplyResources(this.radioButtonZip, "radioButtonZip");
            this.radioButtonZip.Name = "radioButtonZip";
            this.radioButtonZip.TabStop = true;
            this.radioButtonZip.UseVisualStyleBackColor = true;
            this.radioButtonZip.CheckedChanged += new System.EventHandler(this.radioButtonZip_CheckedChanged);
            // 
            // radioButtonISO
            // 
            resources.ApplyResources(this.radioButtonISO, "radioButtonISO");
            this.radioButtonISO.Name = "radioButtonISO";
            this.radioButtonISO.TabStop = true;
            this.radioButtonISO.UseVisualStyleBackColor = true;
            this.radioButtonISO.CheckedChanged += new System.EventHandler(this.radioButtonISO_CheckedChanged);
            // 
            // checkBoxInstalledAutomatically
            // 
            resources.ApplyResources(this.checkBoxInstalledAutomatically, "checkBoxInstalledAutomatically");
            this.checkBoxInstalledAutomatically.Name = "checkBoxInstalledAutomatically";
            this.checkBoxInstalledAutomatically.CheckedChanged += new System.EventHandler(this.checkBoxInstalledAutomatically_CheckedChanged);
            // 
            // buttonLogFile
            // 
            resources.ApplyResources(this.buttonLogFile, "buttonLogFile");
            this.buttonLogFile.Name = "buttonLogFile";
            this.buttonLogFile.Click += new System.EventHandler(this.buttonLogFile_Click);
            // 
            // buttonCheckUpdate
            // 
            resources.ApplyResources(this.buttonCheckUpdate, "buttonCheckUpdate");
            this.buttonCheckUpdate.Name = "buttonCheckUpdate";
            this.buttonCheckUpdate.Click += new System.EventHandler(this.buttonCheckUpdate_Click);
            // 
            // checkBoxCheckAutomaticUpdates
            // 
            resources.ApplyResources(this.checkBoxCheckAutomaticUpdates, "checkBoxCheckAutomaticUpdates");
            this.checkBoxCheckAutomaticUpdates.Name = "checkBoxCheckAutomaticUpdates";
            // 
            // checkBoxDirectCreate
            // 
            resources.ApplyResources(this.checkBoxDirectCreate, "checkBoxDirectCreate");
            this.checkBoxDirectCreate.Name = "checkBoxDirectCreate";
            this.checkBoxDirectCreate.CheckedChanged += new System.EventHandler(this.checkBoxDirectCreate_CheckedChanged);
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Controls.Add(this.tabPage4);
            this.tabControl1.Controls.Add(this.tabPage5);
            resources.ApplyResources(this.tabControl1, "tabControl1");
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            this.tabControl1.Click += new System.EventHandler(this.tabControl1_Click);
            // 
            // tabPage5
            // 
            this.tabPage5.Controls.Add(this.buttonCreateZipFile);
            this.tabPage5.Controls.Add(this.buttonCreateKeyFile);
            resources.ApplyResources(this.tabPage5, "tabPage5");
            this.tabPage5.Name = "tabPage5";
            // 
            // buttonCreateZipFile
            // 
            resources.ApplyResources(this.buttonCreateZipFile, "buttonCreateZipFile");
            this.buttonCreateZipFile.Name = "buttonCreateZipFile";
            this.buttonCreateZipFile.Click += new System.EventHandler(this.buttonCreateZipFile_Click);
            // 
            // buttonCreateKeyFile
            // 
            resources.ApplyResources(this.buttonCreateKeyFile, "buttonCreateKeyFile");
            this.buttonCreateKeyFile.Name = "buttonCreateKeyFile";
            this.buttonCreateKeyFile.Click += new System.EventHandler(this.buttonCreateKeyFile_Click);
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.label1);
            resources.ApplyResources(this.tabPage4, "tabPage4");
            this.tabPage4.Name = "tabPage4";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // FormEnv
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.Controls.Add(this.tabControl1);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormEnv";
            this.ShowInTaskbar = false;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormEnv_FormClosed);
            this.Load += new System.EventHandler(this.FormEnv_Load);
            this.Shown += new System.EventHandler(this.FormEnv_Shown);
            this.Resize += new System.EventHandler(this.FormEnv_Resize);
            this.tabPage3.ResumeLayout(false);
            this.tabPage3.PerformLayout();
            this.tabPage1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.groupBoxFormatSelection.ResumeLayout(false);
            this.groupBoxFormatSelection.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage5.ResumeLayout(false);
            this.tabPage4.ResumeLayout(false);
            this.tabPage4.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}

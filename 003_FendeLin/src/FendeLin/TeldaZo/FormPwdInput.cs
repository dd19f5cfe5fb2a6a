/*
 * Shows a password dialog that takes a key either typed into the text box or read from a dropped
 * file. The result is left in StrKey for the caller to read once the form closes. Load clears
 * StrKey and applies the theme colours. OK or Enter sends the typed text through Ent, while Cancel
 * or Escape empties StrKey and closes. When NotifyDifferentPwd is set, Ent checks whether the key
 * matches the one stored in LastPwd before closing.
 */
using System;
using System.Windows.Forms;
using FendeLin.Crypt;
using System.Drawing;
using System.Text;
using System.IO;
using FendeLin.TeldaZo.Properties;

namespace FendeLin.TeldaZo
{
    /// <summary>
    /// 画面　パスワード入力
    /// </summary>
    public class FormPwdInput : System.Windows.Forms.Form
    {
        /// <summary>
        /// 結果としてのパスワード
        /// </summary>
        internal string? StrKey;

        #region コンポーネント
        /// <summary>
        /// 必要なデザイナ変数です。
        /// </summary>
        private System.ComponentModel.IContainer? components;

        private Label label1;
        private TextBox textBoxKey;
        private Button buttonEnt;
        private Button buttonC;
        private Button buttonSee;
        private Label labelByte;
        private Label labelDropKeyFile;
        #endregion

        public FormPwdInput()
        {
            //この呼び出しは、Windows フォーム デザイナで必要です。
            InitializeComponent();
        }

        private void FormPwdInput_Load(object sender, EventArgs e)
        {
            //初期設定

            Text = ClassTeldaZo.F_Main!.Text;

            // Starts empty so the caller sees an empty key unless Ent assigns one before the form
            // closes.
            StrKey = string.Empty;

            textBoxKey.Clear();
            textBoxKey.PasswordChar = '●';
            labelByte.Text = string.Empty;
            ClassTeldaZo.C_Theme!.GetAppsUseLightTheme();
            BackColor = ClassTeldaZo.C_Theme.FormBackColorLightBlue;
            label1.BackColor = BackColor;
            labelByte.BackColor = BackColor;
            label1.ForeColor = ClassTeldaZo.C_Theme.DisplayForeColor;
            labelByte.ForeColor = ClassTeldaZo.C_Theme.DisplayForeColor;
        }

        private void ButtonC_Click(object sender, EventArgs e)
        {
            Cancel();
        }
        private void ButtonEnt_Click(object sender, EventArgs e)
        {
            Ent(true);
        }

        /// <summary>
        /// キャンセル
        /// </summary>
        private void Cancel()
        {
            // An empty StrKey is the only signal the caller gets that no password was given.
            StrKey = string.Empty;
            Close();
        }
        /// <summary>
        /// パスワードの確定
        /// </summary>
        private void Ent(bool byText)
        {
            // byText is false only on the file-drop path, where PwdFileInput has already filled
            // StrKey, so the text box is not read.
            if (byText)
            {
                if (string.IsNullOrEmpty(textBoxKey.Text))
                {
                    // With an empty box the dialog stays open and StrKey keeps its earlier value.
                    _ = FormInf.Show(this, Resources.No_password_has_been, MessageBoxIcon.Warning, 1500);
                    textBoxKey.Focus();
                    return;
                }

                StrKey = textBoxKey.Text;
            }

            // This check counts characters, while TextChanged counts the bytes returned by
            // KsFunc.ToBytes; either way it only warns and processing continues.
            if (StrKey!.Length > 99)
            {
                _ = MsgBox.ShowDialog(Resources.Passwords_larger_than_99, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            //パスワードカウンター
            if (ClassTeldaZo.C_Ks102!.NotifyDifferentPwd)
            {
                // Compares the new key with the previous one. It decrypts the stored LastPwd with
                // the new key and compares the result with the Base64 text of the ptest resource.
                try
                {
                    byte[] bytKey = KsFunc.ToBytes(StrKey);
                    string testStr = Convert.ToBase64String(Resources.ptest);
                    //復号化のみ行う
                    KsCrypt objKsCrypt = new();
                    //前回使ったキー
                    if (!string.IsNullOrEmpty(ClassTeldaZo.C_Ks102.LastPwd))
                    {
                        //前回キーの復号化
                        string lastPwd = objKsCrypt.Decrypt(ClassTeldaZo.C_Ks102.LastPwd, bytKey);
                        // A mismatch means a different key from last time. OK continues, while
                        // Cancel clears the box and keeps the dialog open without updating
                        // LastPwd.
                        if (testStr != lastPwd)
                        {
                            DialogResult okCancel = MsgBox.ShowDialog(Resources.Different_from_the_password, Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                            if (okCancel == DialogResult.Cancel)
                            {
                                textBoxKey.Clear();
                                textBoxKey.Focus();
                                return;
                            }
                        }
                    }

                    // Re-encrypts the check text under the current key so the next entry is
                    // compared against it; this also runs on first use, when LastPwd is empty.
                    ClassTeldaZo.C_Ks102.LastPwd = objKsCrypt.Encrypt(testStr, bytKey);
                }
                catch (Exception ex)
                {
                    // Any exception, such as decrypting with a non-matching key, is logged and
                    // LastPwd is cleared, so the next entry is treated as first use; the dialog
                    // still closes below.
                    ClassTeldaZo.C_KsLog!.WriteLog(ex);
                    ClassTeldaZo.C_Ks102.LastPwd = string.Empty;
                }
            }
            this.Close();
        }

        private void TextBoxKey_KeyDown(object sender, KeyEventArgs e)
        {

            // Enter acts like the OK button and Escape like Cancel.
            if (e.KeyCode == Keys.Enter)
            {
                Ent(true);
            }
            else if (e.KeyCode == Keys.Escape)
            {
                Cancel();
            }
        }

        private void ButtonSee_Click(object sender, EventArgs e)
        {
            if (textBoxKey.PasswordChar == '●')
            {
                // '\0' turns masking off so the text is shown as typed.
                textBoxKey.PasswordChar = '\0';
            }
            else
            {
                textBoxKey.PasswordChar = '●';
            }
            textBoxKey.Focus();
        }

        private void TextBoxKey_TextChanged(object sender, EventArgs e)
        {
            // The label shows the byte count from KsFunc.ToBytes, not the character count, and the
            // warning below repeats on every change while the count stays above 99.
            byte[] bytKey = KsFunc.ToBytes(textBoxKey.Text);

            //バイト数
            labelByte.Text = bytKey.Length + " Byte";

            if (bytKey.Length > 99)
            {
                _ = MsgBox.ShowDialog(Resources.Passwords_larger_than_99, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            //強制的に描画させる
            Application.DoEvents();
        }

        #region ファイルドロップ
        private void PwdFileInput(string newFileName)
        {
            // Reads the whole file into memory; the length is cast to int to size the buffer.
            FileStream inFs = new(newFileName, FileMode.Open, FileAccess.Read);
            int bufInLen = (int)inFs.Length;
            byte[] bytPwd = new byte[bufInLen]; //バイト配列をつくる

            BinaryReader br = new(inFs);
            bytPwd = br.ReadBytes(bufInLen);
            br.Close();
            br.Dispose();

            inFs.Close();
            inFs.Dispose();

            //ファイルを複合してパスワードに代入
            KsCrypt objKsC = new();
            // The file content is decrypted with a fixed slice of the ptest resource as the key,
            // and the decoded UTF-8 text replaces StrKey.
            bytPwd = objKsC.Decrypt(bytPwd, KsFunc.SubBytes(Resources.ptest, 512, 543));
            StrKey = Encoding.UTF8.GetString(bytPwd);

            //エンター
            Ent(false);
        }

        private void FormPwdInput_DragEnter(object sender, DragEventArgs e)
        {
            //ドラッグされているデータがファイルだけか
            string[] s;
            try
            {
                // If the dragged data is not a file list, the cast or lookup throws and the effect
                // is left at its default, so no drop is accepted.
                s = (string[])e.Data!.GetData(DataFormats.FileDrop)!;
            }
            catch (Exception)
            {
                return;
            }
            // Only the first path is checked; FileInfo.Exists is false for a folder, so folders
            // get None.
            if (s.Length != 0)
            {


                //コピー元ファイルとフォルダ
                string sFile1 = s[0];
                FileInfo objFl1 = new(sFile1);

                //ファイルなら
                if (objFl1.Exists)
                {
                    e.Effect = DragDropEffects.Copy;
                }
                else
                {  //初期値
                    e.Effect = DragDropEffects.None;
                }
            }
        }

        private void FormPwdInput_DragDrop(object sender, DragEventArgs e)
        {
            try
            {
                // Only the first dropped file is used; exceptions from reading or decrypting are
                // caught here, so such a drop leaves the dialog open with no message.
                string[] s = (string[])e.Data!.GetData(DataFormats.FileDrop)!;
                PwdFileInput(s[0]);
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Windows フォーム デザイナで生成されたコード
        /// <summary>
        /// 使用されているリソースに後処理を実行します。
        /// </summary>
        /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// デザイナ サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディタで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new(typeof(FormPwdInput));
            label1 = new Label();
            textBoxKey = new TextBox();
            buttonEnt = new Button();
            buttonC = new Button();
            buttonSee = new Button();
            labelByte = new Label();
            labelDropKeyFile = new Label();
            SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.Name = "label1";
            // 
            // textBoxKey
            // 
            resources.ApplyResources(textBoxKey, "textBoxKey");
            textBoxKey.Name = "textBoxKey";
            textBoxKey.TextChanged += TextBoxKey_TextChanged;
            textBoxKey.KeyDown += TextBoxKey_KeyDown;
            // 
            // buttonEnt
            // 
            resources.ApplyResources(buttonEnt, "buttonEnt");
            buttonEnt.Name = "buttonEnt";
            buttonEnt.UseVisualStyleBackColor = true;
            buttonEnt.Click += ButtonEnt_Click;
            // 
            // buttonC
            // 
            resources.ApplyResources(buttonC, "buttonC");
            buttonC.Name = "buttonC";
            buttonC.UseVisualStyleBackColor = true;
            buttonC.Click += ButtonC_Click;
            // 
            // buttonSee
            // 
            resources.ApplyResources(buttonSee, "buttonSee");
            buttonSee.Name = "buttonSee";
            buttonSee.UseVisualStyleBackColor = true;
            buttonSee.Click += ButtonSee_Click;
            // 
            // labelByte
            // 
            resources.ApplyResources(labelByte, "labelByte");
            labelByte.Name = "labelByte";
            // 
            // labelDropKeyFile
            // 
            labelDropKeyFile.BackColor = Color.Transparent;
            resources.ApplyResources(labelDropKeyFile, "labelDropKeyFile");
            labelDropKeyFile.Name = "labelDropKeyFile";
            // 
            // FormPwdInput
            // 
            AllowDrop = true;
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.FromArgb(192, 255, 255);
            ControlBox = false;
            Controls.Add(labelDropKeyFile);
            Controls.Add(labelByte);
            Controls.Add(buttonSee);
            Controls.Add(buttonC);
            Controls.Add(buttonEnt);
            Controls.Add(textBoxKey);
            Controls.Add(label1);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Name = "FormPwdInput";
            ShowInTaskbar = false;
            Load += FormPwdInput_Load;
            DragDrop += FormPwdInput_DragDrop;
            DragEnter += FormPwdInput_DragEnter;
            ResumeLayout(false);
            PerformLayout();

        }
        #endregion

    }
}

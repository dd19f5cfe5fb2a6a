/*
 * Shows a modal message box modeled on MessageBox.Show, sized to its text and colored from the
 * system light or dark setting. A caller sets the Msg_ properties, calls ShowDialog, then reads
 * Msg_GetDialogResult and Msg_GetCheckBoxChecked. ShowDialog measures the message, the checkbox
 * text and a Cancel caption, then lays out the label, the icon, the checkbox and a bottom panel of
 * three buttons. It also picks the button captions, their visibility and the starting focus from
 * Msg_Buttons and Msg_DefaultButton. Each button's click handler maps its slot and the button set
 * to a DialogResult kept in a field, then closes the form, after which the properties are reset so
 * the instance can be shown again.
 */
using FendeLin.Properties;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace FendeLin
{
    public partial class FormMsgBox : Form
    {
        //戻り値用
        private DialogResult dialogResult;
        /// <summary>
        /// Holds the value set by the last button click; ShowDialog discards the base result, so
        /// this is how a caller learns which button was pressed.
        /// </summary>
        public DialogResult Msg_GetDialogResult 
        { 
            get
            {
                return dialogResult;
            }
        }

        /// <summary>
        /// Reads the checkbox live; it stays valid after ShowDialog returns because the reset after
        /// closing leaves Checked alone, and it is cleared only when the next ShowDialog starts.
        /// </summary>
        public bool Msg_GetCheckBoxChecked
        {
            get
            {
                return checkBox1.Checked;
            }
        }

        //オーナー
        public IWin32Window? Msg_Owner { get; set; }
        //MessageBox.Showで指定できるのと同じプロパティ
        public string Msg_Message { get; set; }
        public string Msg_Caption { get; set; }
        public string Msg_CheckBoxText { get; set; }
        public MessageBoxButtons Msg_Buttons { get; set; }
        public MessageBoxIcon Msg_Icon { get; set; }
        public MessageBoxDefaultButton Msg_DefaultButton { get; set; }
        public Color Msg_BackColor { get; set; }
        public Font Msg_Font { get; set; }

        /// <summary>
        /// Restores the defaults: empty texts, the OK button, the Information icon, the first
        /// default button and the default font; SetTheme then sets Msg_BackColor and the panel and
        /// text colors, so the back color also returns to the theme's value.
        /// </summary>
        private void IniFormMessageBox()
        {
            this.Msg_Owner = null;
            this.Msg_Message = "";
            this.Msg_Caption = "";
            this.Msg_CheckBoxText = "";
            this.Msg_Buttons = MessageBoxButtons.OK;
            this.Msg_Icon = MessageBoxIcon.Information;
            this.Msg_DefaultButton = MessageBoxDefaultButton.Button1;
            Msg_Font = new Font("Yu Gothic UI", 14.25f, FontStyle.Regular, GraphicsUnit.Point);
            SetTheme();
        }

        /// <summary>
        /// Designer setup must run first because IniFormMessageBox and SetTheme write to the
        /// controls it creates.
        /// </summary>
        public FormMsgBox()
        {
            InitializeComponent();
            IniFormMessageBox();
        }

        /// <summary>
        /// Hides Form.ShowDialog and returns nothing; the whole layout is rebuilt on every call
        /// from the current Msg_ properties, so they must be set before calling.
        /// </summary>
        public new void ShowDialog()
        {
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = this.Msg_Caption;
            this.BackColor = Msg_BackColor;
            this.labelMsg.BackColor = Msg_BackColor;
            this.pictureBox1.BackColor = Msg_BackColor;
            this.checkBox1.BackColor = Msg_BackColor;

            // Used below only in exact comparisons with "ja" to choose Japanese captions; every
            // other culture name selects English captions.
            string culture = CultureInfo.CurrentUICulture.Name;
            // The label size is the measured message clamped to at least 300 by 60, so a 120x30
            // measurement becomes 300x60, and Size.Ceiling rounds any fractional size up.
            SizeF sizef = MeasureString(labelMsg, Msg_Message, Msg_Font);
            if (sizef.Width < 300)
            {
                sizef.Width = 300f;
            }
            if (sizef.Height < 60)
            {
                sizef.Height = 60f;
            }
            labelMsg.Size = Size.Ceiling(sizef);

            // With no checkbox text the box is hidden and given zero height, so it adds nothing to
            // the form height summed below.
            if (string.IsNullOrEmpty(Msg_CheckBoxText))
            {
                checkBox1.Height = 0;
                checkBox1.Width = 30;
                checkBox1.Visible = false;
            }
            else
            {
                sizef = MeasureString(checkBox1, Msg_CheckBoxText, Msg_Font);
                // The height is truncated, and 20 is added to the width because the measured text
                // alone leaves no room for the check square.
                sizef.Height = (int)sizef.Height;
                sizef.Width = sizef.Width + 20;
                this.checkBox1.Size = Size.Ceiling(sizef);
                checkBox1.Visible = true;
            }
            //キャンセルを基準にして各ボタンのサイズを決める。
            if (Msg_Font.Size > 14)
            {
                // Button captions are capped at 14 points; the default 14.25-point font therefore
                // gets a 14-point button font, while smaller fonts keep button3's existing font.
                this.button3.Font = new Font(Msg_Font.FontFamily, 14);
            }
            // All buttons take the size of one button fitted to the Cancel caption in the current
            // language, whatever captions they finally show.
            sizef = MeasureString(button3, culture == "ja" ? "キャンセル" : "Cancel", button3.Font);
            // The 8 covers the 4-pixel border inset on each side: Mono draws a button caption only
            // when a whole line fits inside it.
            sizef.Height = (int)(sizef.Height * 1.15) + 8; //系数は文字サイズの変更に応じて変更しました。必要が無ければ「*1.15」を削除してください。
            // Adds 30 pixels of horizontal padding around the caption.
            sizef.Width = sizef.Width + 30;
            button3.Size = Size.Ceiling(sizef);

            // Panel and client width are the label width plus 90, covering the label's 80-pixel
            // left offset and a 10-pixel right margin; with the 300 minimum that gives 390.
            panel1.Width = 90 + this.labelMsg.Width;
            panel1.Height = button3.Height + 20;
            // Client height stacks a 10-pixel top margin, the label, the checkbox (0 when hidden)
            // and the button panel.
            Size formsize = new()
            {
                Width = panel1.Width,
                Height = 10 + this.labelMsg.Size.Height + checkBox1.Height + this.panel1.Height
            };
            this.ClientSize = formsize;
            this.labelMsg.Top = 10;
            this.labelMsg.Left = 80;
            this.labelMsg.Text = this.Msg_Message;
            this.labelMsg.Font = this.Msg_Font;

            this.pictureBox1.Height = 60;
            this.pictureBox1.Width = 60;
            this.pictureBox1.Left = 10;
            // Centers the 60-pixel icon vertically on the label; with the minimum 60-pixel label
            // the icon's top is 10.
            this.pictureBox1.Top = (this.labelMsg.Height - this.pictureBox1.Height) / 2 + this.labelMsg.Top;
            this.pictureBox1.SizeMode = PictureBoxSizeMode.CenterImage;

            this.checkBox1.Left = this.labelMsg.Left;
            // The checkbox sits directly below the label, aligned with the label's left edge.
            this.checkBox1.Top = this.labelMsg.Top + this.labelMsg.Height;
            this.checkBox1.Text = Msg_CheckBoxText;
            this.checkBox1.Font = Msg_Font;
            this.checkBox1.Checked = false;

            // The panel is flush with the bottom of the client area and spans its full width from
            // left 0.
            this.panel1.Top = formsize.Height - this.panel1.Height;
            this.panel1.Left = 0;

            //ボタンの大きさを「button3=キャンセル」ボタンに統一する。
            this.button2.Size = this.button3.Size;
            this.button1.Size = this.button3.Size;
            //ボタンのtopはセンタリングする
            this.button3.Top = (this.panel1.Height - button3.Height) / 2;
            this.button2.Top = this.button3.Top;
            this.button1.Top = this.button3.Top;
            //ボタンのフォントは共通
            this.button2.Font = this.button3.Font;
            this.button1.Font = button3.Font;

            // With a single OK button, button3 is centered; all three buttons share one size, so
            // button1's width equals button3's.
            if (Msg_Buttons == MessageBoxButtons.OK)
            {
                button3.Left = (this.panel1.Width - button1.Width) / 2;
            }
            else
            {
                // Otherwise the buttons are packed from the right with 10-pixel gaps: for a
                // 390-wide panel and 100-wide buttons the lefts are 280, 170 and 60.
                button3.Left = this.panel1.Width - 10 - this.button3.Width;
                button2.Left = button3.Left - 10 - button3.Width;
                button1.Left = button2.Left - 10 - button3.Width;
            }

            // button3 is the rightmost slot and is used by every set; two-button sets use button2
            // and button3 and hide button1, and only YesNoCancel and AbortRetryIgnore show all
            // three.
            if (Msg_Buttons == MessageBoxButtons.OK)
            {
                this.button1.Text = "";
                this.button2.Text = "";
                this.button3.Text = "OK";
                button1.Visible = false;
                button2.Visible = false;
                button3.Visible = true;
            }
            else if (Msg_Buttons == MessageBoxButtons.YesNo)
            {
                this.button1.Text = "";
                this.button2.Text = culture == "ja" ? "はい" : "Yes";
                this.button3.Text = culture == "ja" ? "いいえ" : "No";
                button1.Visible = false;
                button2.Visible = true;
                button3.Visible = true;
            }
            else if (Msg_Buttons == MessageBoxButtons.OKCancel)
            {
                this.button1.Text = "";
                this.button2.Text = "OK";
                this.button3.Text = culture == "ja" ? "キャンセル" : "Cancel";
                button1.Visible = false;
                button2.Visible = true;
                button3.Visible = true;
            }
            else if (Msg_Buttons == MessageBoxButtons.YesNoCancel)
            {
                this.button1.Text = culture == "ja" ? "はい" : "Yes";
                this.button2.Text = culture == "ja" ? "いいえ" : "No";
                this.button3.Text = culture == "ja" ? "キャンセル" : "Cancel";
                button1.Visible = true;
                button2.Visible = true;
                button3.Visible = true;
            }
            else if (Msg_Buttons == MessageBoxButtons.RetryCancel)
            {
                this.button1.Text = "";
                this.button2.Text = culture == "ja" ? "再試行" : "Retry";
                this.button3.Text = culture == "ja" ? "キャンセル" : "Cancel";
                button1.Visible = false;
                button2.Visible = true;
                button3.Visible = true;
            }
            else if (Msg_Buttons == MessageBoxButtons.AbortRetryIgnore)
            {
                this.button1.Text = culture == "ja" ? "中止" : "Abort";
                this.button2.Text = culture == "ja" ? "再試行" : "Retry";
                this.button3.Text = culture == "ja" ? "無視" : "Ignore";
                button1.Visible = true;
                button2.Visible = true;
                button3.Visible = true;
            }

            //デフォルトボタン
            bool button1Shown = Msg_Buttons == MessageBoxButtons.YesNoCancel || Msg_Buttons == MessageBoxButtons.AbortRetryIgnore;
            // These flags mirror the visibility set above, and each branch below starts focus on a
            // button that is shown, so a hidden button never receives focus.
            bool button2Shown = Msg_Buttons != MessageBoxButtons.OK;
            if (Msg_DefaultButton == MessageBoxDefaultButton.Button1)
            {
                if (button1Shown)
                {
                    this.ActiveControl = this.button1;
                }
                else if (button2Shown)
                {
                    this.ActiveControl = this.button2;
                }
                else
                {
                    this.ActiveControl = this.button3;
                }
            }
            else if (Msg_DefaultButton == MessageBoxDefaultButton.Button2)
            {
                if (button1Shown)
                {
                    this.ActiveControl = this.button2;
                }
                else if (button2Shown)
                {
                    this.ActiveControl = this.button3;
                }
                else
                {
                    this.ActiveControl = this.button3;
                }
            }
            else if (Msg_DefaultButton == MessageBoxDefaultButton.Button3)
            {
                if (button1Shown)
                {
                    this.ActiveControl = this.button3;
                }
                else if (button2Shown)
                {
                    this.ActiveControl = this.button2;
                }
                else
                {
                    this.ActiveControl = this.button3;
                }
            }

            // Each icon value sets a resource image and None clears it; Error, Stop, Warning and
            // Asterisk share values with Hand, Exclamation and Information, so they take the same
            // branches.
            if (Msg_Icon == MessageBoxIcon.None) pictureBox1.Image = null;
            else if (Msg_Icon == MessageBoxIcon.Hand) pictureBox1.Image = Resources._16;
            else if (Msg_Icon == MessageBoxIcon.Question) pictureBox1.Image = Resources._32;
            else if (Msg_Icon == MessageBoxIcon.Exclamation) pictureBox1.Image = Resources._48;
            else if (Msg_Icon == MessageBoxIcon.Information) pictureBox1.Image = Resources._64;

            // Runs modally, with the owner window when one is given; the base return value is
            // discarded because the result comes from the button handlers.
            if (this.Msg_Owner == null) _ = base.ShowDialog();
            else _ = base.ShowDialog(this.Msg_Owner);
            // Defaults are restored only after the modal loop ends, so the properties must be set
            // again before each show, while the stored result and the checkbox state remain
            // readable.
            IniFormMessageBox();

        }

        /// <summary>
        /// button1 is the left slot; it is visible only for YesNoCancel and AbortRetryIgnore, where
        /// it stands for Yes or Abort.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            if (Msg_Buttons == MessageBoxButtons.OK) dialogResult = DialogResult.None;
            else if (Msg_Buttons == MessageBoxButtons.OKCancel) dialogResult = DialogResult.None;
            else if (Msg_Buttons == MessageBoxButtons.RetryCancel) dialogResult = DialogResult.Retry;
            else if (Msg_Buttons == MessageBoxButtons.YesNo)
            {
                dialogResult = DialogResult.None;
            }
            else if (Msg_Buttons == MessageBoxButtons.YesNoCancel) dialogResult = DialogResult.Yes;
            else if (Msg_Buttons == MessageBoxButtons.AbortRetryIgnore) dialogResult = DialogResult.Abort;
            this.Close();
        }

        /// <summary>
        /// button2 is the middle slot, holding OK, Yes, No or Retry depending on the button set.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            if (Msg_Buttons == MessageBoxButtons.OK) dialogResult = DialogResult.None;
            else if (Msg_Buttons == MessageBoxButtons.OKCancel) dialogResult = DialogResult.OK;
            else if (Msg_Buttons == MessageBoxButtons.RetryCancel) dialogResult = DialogResult.Retry;
            else if (Msg_Buttons == MessageBoxButtons.YesNo)
            {
                dialogResult = DialogResult.Yes;
            }
            else if (Msg_Buttons == MessageBoxButtons.YesNoCancel) dialogResult = DialogResult.No;
            else if (Msg_Buttons == MessageBoxButtons.AbortRetryIgnore) dialogResult = DialogResult.Retry;
            this.Close();
        }

        /// <summary>
        /// button3 is the right slot, shown in every set, and gives OK, No, Cancel or Ignore;
        /// closing the form ends the modal loop in ShowDialog.
        /// </summary>
        private void button3_Click(object sender, EventArgs e)
        {
            if (Msg_Buttons == MessageBoxButtons.OK) dialogResult = DialogResult.OK;
            else if (Msg_Buttons == MessageBoxButtons.OKCancel) dialogResult = DialogResult.Cancel;
            else if (Msg_Buttons == MessageBoxButtons.RetryCancel) dialogResult = DialogResult.Cancel;
            else if (Msg_Buttons == MessageBoxButtons.YesNo)
            {
                dialogResult = DialogResult.No;
            }
            else if (Msg_Buttons == MessageBoxButtons.YesNoCancel) dialogResult = DialogResult.Cancel;
            else if (Msg_Buttons == MessageBoxButtons.AbortRetryIgnore) dialogResult = DialogResult.Ignore;
            this.Close();
        }

        //文字列の描画サイズを求める
        private static SizeF MeasureString(Control control, string text, Font font)
        {
            SizeF sizef;
            // Measures with a Graphics object created from the given control, so the result uses
            // that control's device context, and releases the object once the size is taken.
            Graphics g = control.CreateGraphics();
            sizef = g.MeasureString(text, font);
            g.Dispose();
            return sizef;
        }
        private void SetTheme()
        {
            enumAppsTheme theme;
            // A return of 0 selects the dark theme; 1 and any other value select the light theme.
            switch (KsFunc.GetAppsUseLightTheme())
            {
                case 0:
                    theme = enumAppsTheme.Dark;
                    break;
                case 1:
                    theme = enumAppsTheme.Light;
                    break;
                default:
                    theme = enumAppsTheme.Light;
                    break;
            }

            // Only the background is stored in Msg_BackColor, which ShowDialog later copies onto
            // the form, label, icon and checkbox; the panel and text colors are set directly here.
            switch(theme)
            {
                case enumAppsTheme.Dark:
                    this.Msg_BackColor = Color.Black;
                    this.panel1.BackColor = Color.DimGray;
                    this.labelMsg.ForeColor = Color.White;
                    this.checkBox1.ForeColor = Color.White;
                    break;

                case enumAppsTheme.Light:
                    this.Msg_BackColor = Color.White;
                    this.panel1.BackColor = Color.WhiteSmoke;
                    this.labelMsg.ForeColor = Color.Black;
                    this.checkBox1.ForeColor = Color.Black;
                    break;
            }
        }
    }
}

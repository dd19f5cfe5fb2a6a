namespace FendeLin
{
    /// <summary>
    /// Represents a borderless notification form for displaying messages.
    /// </summary>
    /// <remarks>
    /// FormInfBase shows a message with a background color and sound chosen by the message box icon type,
    /// sizes itself to the text, and closes automatically after the given display time.
    /// </remarks>
    internal class FormInfBase : System.Windows.Forms.Form
    {
        /// <summary>
        /// Component container for designer-generated code.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Label control for displaying the message text.
        /// </summary>
        private System.Windows.Forms.Label labelMessage;

        /// <summary>
        /// Timer used to auto-close the notification after the specified interval.
        /// </summary>
        private System.Windows.Forms.Timer timer1;

        /// <summary>
        /// Initializes a new instance of the <see cref="FormInfBase"/> class.
        /// </summary>
        /// <remarks>
        /// Calls InitializeComponent to set up the UI elements.
        /// </remarks>
        internal FormInfBase()
        {
            InitializeComponent();
        }

        #region  メソッド

        #region メッセージ

        /// <summary>
        /// Displays a message dialog with specified parameters.
        /// </summary>
        /// <param name="owner">The owner window of the dialog.</param>
        /// <param name="message">The message text to display.</param>
        /// <param name="msgBoxIcon">Icon type that determines the sound and colors of the message box.</param>
        /// <param name="displayTime">Time in milliseconds before the dialog automatically closes.</param>
        internal void ShowDialog(System.Windows.Forms.IWin32Window owner, string message, System.Windows.Forms.MessageBoxIcon msgBoxIcon, int displayTime)
        {
            timer1.Interval = displayTime;
            labelMessage.Text = message;
            SetSize();
            SetColorAndSound(msgBoxIcon);
            timer1.Enabled = true;
            if (owner is null)
            {
                this.ShowDialog();
            }
            else
            {
                this.ShowDialog(owner);
            }
        }

        /// <summary>
        /// Displays a message as a non-modal form with specified parameters.
        /// </summary>
        /// <param name="owner">The owner form.</param>
        /// <param name="message">The message text to display.</param>
        /// <param name="msgBoxIcon">Icon type that determines the sound and colors of the message box.</param>
        /// <param name="displayTime">Time in milliseconds before the form automatically closes.</param>
        internal void Show(System.Windows.Forms.Form owner, string message, System.Windows.Forms.MessageBoxIcon msgBoxIcon, int displayTime)
        {
            timer1.Interval = displayTime;
            labelMessage.Text = message;
            SetSize();
            SetColorAndSound(msgBoxIcon);
            timer1.Enabled = true;
            this.TopMost = true;
            if (owner is null)
            {
                this.Show();
            }
            else
            {
                this.Show(owner);
            }
        }

        /// <summary>
        /// Adjusts the label and form size based on the text content.
        /// </summary>
        private void SetSize()
        {
            var labelSize = MeasureString(labelMessage, labelMessage.Text, labelMessage.Font);
            int labelWidth;
            if (labelSize.Width < 300.0F) { labelWidth = 400; } else { labelWidth = (int)(labelSize.Width * 1.1); }
            int labelHeight = (int)(labelSize.Height * 1.3);
            labelMessage.Size = new System.Drawing.Size(labelWidth, labelHeight);
            labelMessage.Location = new System.Drawing.Point(15, 15);

            this.Size = new System.Drawing.Size(labelWidth + 30, labelHeight + 30);
        }

        /// <summary>
        /// Sets the form background color and plays a sound based on the message box icon type.
        /// </summary>
        /// <param name="messageBoxIcon">The icon type that determines sound and color scheme.</param>
        private void SetColorAndSound(System.Windows.Forms.MessageBoxIcon messageBoxIcon)
        {
            if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Information)
            {
                this.BackColor = System.Drawing.Color.Cyan;
                System.Media.SystemSounds.Asterisk.Play();
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Warning)
            {
                this.BackColor = System.Drawing.Color.Yellow;
                System.Media.SystemSounds.Exclamation.Play();
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Question)
            {
                this.BackColor = System.Drawing.Color.Yellow;
                System.Media.SystemSounds.Question.Play();
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Error)
            {
                this.BackColor = System.Drawing.Color.Red;
                System.Media.SystemSounds.Hand.Play();
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.None)
            {
                this.BackColor = System.Drawing.Color.Black;
                System.Media.SystemSounds.Beep.Play();
            }
        }

        /// <summary>
        /// Sets the form background color and plays a sound using a file path - alternative implementation.
        /// </summary>
        /// <param name="messageBoxIcon">The icon type that determines sound and color scheme.</param>
        private void SetColorAndSound2(System.Windows.Forms.MessageBoxIcon messageBoxIcon)
        {
            string mediaDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows) + System.IO.Path.DirectorySeparatorChar + "Media" + System.IO.Path.DirectorySeparatorChar;
            System.Media.SoundPlayer player = new();
            if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Information)
            {
                this.BackColor = System.Drawing.Color.Cyan;
                player.SoundLocation = mediaDir + "Windows Background.wav";
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Warning)
            {
                this.BackColor = System.Drawing.Color.Yellow;
                player.SoundLocation = mediaDir + "Windows Background.wav";
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Question)
            {
                this.BackColor = System.Drawing.Color.Yellow;
                player.SoundLocation = mediaDir + "Windows Background.wav";
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.Error)
            {
                this.BackColor = System.Drawing.Color.Red;
                player.SoundLocation = mediaDir + "Windows Background.wav";
            }
            else if (messageBoxIcon == System.Windows.Forms.MessageBoxIcon.None)
            {
                this.BackColor = System.Drawing.Color.Black;
                player.SoundLocation = mediaDir + "Windows Background.wav";
            }
            player.Play();
            player.Dispose();
        }

        /// <summary>
        /// Measures the width and height of a string when drawn with the specified font.
        /// </summary>
        /// <param name="control">The control to measure against.</param>
        /// <param name="text">The text to measure.</param>
        /// <param name="font">The font to use for measurement.</param>
        /// <returns>The size of the string in pixels.</returns>
        public static System.Drawing.SizeF MeasureString(System.Windows.Forms.Control control, string text, System.Drawing.Font font)
        {
            System.Drawing.Graphics g = control.CreateGraphics();
            System.Drawing.SizeF sizeF = g.MeasureString(text, font);
            g.Dispose();
            return sizeF;
        }

        #endregion メッセージ

        #endregion メソッド

        /// <summary>
        /// Timer event handler that closes the form after the display time elapses.
        /// </summary>
        /// <param name="sender">The event source.</param>
        /// <param name="e">Event arguments.</param>
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            timer1.Enabled = false;
            // Close ends a modal loop and enables the owner again (disposing a modal form leaves it disabled under Mono);
            // it disposes a modeless form, and FormInf disposes a modal one.
            this.Close();
        }

        /// <summary>
        /// Releases the unmanaged resources and optionally releases managed resources.
        /// </summary>
        /// <param name="disposing">True to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            labelMessage = new System.Windows.Forms.Label();
            timer1 = new System.Windows.Forms.Timer(components);
            SuspendLayout();
            //
            // labelMessage
            //
            labelMessage.BackColor = System.Drawing.Color.White;
            labelMessage.Font = new System.Drawing.Font("Yu Gothic UI", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
            labelMessage.Location = new System.Drawing.Point(9, 32);
            labelMessage.Margin = new System.Windows.Forms.Padding(0, 10, 0, 10);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new System.Drawing.Size(799, 40);
            labelMessage.TabIndex = 0;
            labelMessage.Text = "label1";
            labelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            //
            // timer1
            //
            timer1.Tick += timer1_Tick;
            // 
            // FormInf
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.Aqua;
            ClientSize = new System.Drawing.Size(819, 107);
            ControlBox = false;
            Controls.Add(labelMessage);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            Name = "FormInf";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "FormInf";
            ResumeLayout(false);
        }
    }
}

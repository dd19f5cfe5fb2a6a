/*
 * Shows a key passed in through NewKey in a text box, lets the user copy it to the clipboard or
 * close the form, and empties the box once the form has closed. A separate button takes the focus
 * before each of these steps, so the key is not left focused or highlighted.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FendeLin.TeldaZo;
public class FormCreatedKey : Form {
    private IContainer? components = null;
    private TextBox textBoxKey = null!;
    private Button buttonCopyToClipbord = null!;
    private Button buttonC = null!;
    private Button buttonDefault = null!;

    internal FormCreatedKey() {
        InitializeComponent();
    }
    /// <summary>
    /// Write-only, because there is no getter, so callers cannot read the key back through this
    /// property.
    /// </summary>
    internal string NewKey {
        set {
            buttonDefault.Focus();
            textBoxKey.Text = value;
        }
    }
    private void FormCreatedKey_Load(object? sender, EventArgs e) {
        // A Top of -50 moves the focus-holding button above the visible area, where it stays
        // focusable but out of sight.
        buttonDefault.Top = -50;
        this.Text = $"{KsFunc.ThisAppName()}- {Properties.Resources.Key}";
    }
    private void buttonC_Click(object? sender, EventArgs e) {
        buttonDefault.Focus();
        Close();
    }

    private void buttonCopyToClipbord_Click(object? sender, EventArgs e) {
        buttonDefault.Focus();
        Clipboard.SetDataObject(textBoxKey.Text);
        FormInf.ShowDialog(this, Properties.Resources.Copied_to_Clipboard, MessageBoxIcon.Information, 1500);
    }

    private void FormCreatedKey_FormClosed(object? sender, FormClosedEventArgs e) {
        // Emptying the box on close means the key no longer sits in the control after the form is
        // gone.
        textBoxKey.Clear();
    }

    private void FormCreatedKey_Shown(object? sender, EventArgs e) {
        // A selection length of zero removes any highlight on the key when the form first appears.
        textBoxKey.SelectionLength = 0;
    }

    protected override void Dispose(bool disposing) {
        if (disposing && components != null) {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent() {
        ComponentResourceManager resources = new ComponentResourceManager(typeof(FormCreatedKey));
        textBoxKey = new TextBox();
        buttonCopyToClipbord = new Button();
        buttonC = new Button();
        buttonDefault = new Button();
        SuspendLayout();
        // textBoxKey
        resources.ApplyResources(textBoxKey, "textBoxKey");
        textBoxKey.Name = "textBoxKey";
        // buttonCopyToClipbord
        resources.ApplyResources(buttonCopyToClipbord, "buttonCopyToClipbord");
        buttonCopyToClipbord.Name = "buttonCopyToClipbord";
        buttonCopyToClipbord.UseVisualStyleBackColor = true;
        buttonCopyToClipbord.Click += new EventHandler(buttonCopyToClipbord_Click);
        // buttonC
        resources.ApplyResources(buttonC, "buttonC");
        buttonC.Name = "buttonC";
        buttonC.UseVisualStyleBackColor = true;
        buttonC.Click += new EventHandler(buttonC_Click);
        // buttonDefault
        resources.ApplyResources(buttonDefault, "buttonDefault");
        buttonDefault.Name = "buttonDefault";
        buttonDefault.UseVisualStyleBackColor = true;
        // FormCreatedKey
        resources.ApplyResources(this, "$this");
        AutoScaleMode = AutoScaleMode.Font;
        BackColor = Color.FromArgb(255, 192, 255);
        Controls.Add(buttonDefault);
        Controls.Add(buttonC);
        Controls.Add(buttonCopyToClipbord);
        Controls.Add(textBoxKey);
        FormBorderStyle = FormBorderStyle.FixedDialog;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "FormCreatedKey";
        FormClosed += new FormClosedEventHandler(FormCreatedKey_FormClosed);
        Load += new EventHandler(FormCreatedKey_Load);
        Shown += new EventHandler(FormCreatedKey_Shown);
        ResumeLayout(false);
        PerformLayout();
    }
}

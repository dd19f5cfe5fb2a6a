/*
 * Stands in for MessageBox. Each call copies text, caption, buttons and icon onto a new FormMsgBox
 * and shows it modally. It then reads the pressed button back before disposing the form.
 */
using System.Windows.Forms;

namespace FendeLin
{
    /// <summary>
    /// MessageBox.Show の代わりに FormMsgBox を表示し、押されたボタンを返す。
    /// </summary>
    public static class MsgBox
    {
        public static DialogResult ShowDialog(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            using var f = new FormMsgBox();
            f.Msg_Message = text;
            f.Msg_Caption = caption;
            f.Msg_Buttons = buttons;
            f.Msg_Icon = icon;
            f.ShowDialog();
            // This is read inside the using, while the form still exists.
            return f.Msg_GetDialogResult;
        }

        public static DialogResult ShowDialog(string text, string caption, MessageBoxIcon icon)
        {
            return ShowDialog(text, caption, MessageBoxButtons.OK, icon);
        }
    }
}

/*
 * Shows notifications that close themselves, through FormInfBase. ShowDialog is modal and returns
 * only after the form closes. Show is modeless and hands the still-open form back to the caller.
 */
using System.Windows.Forms;

namespace FendeLin
{
    /// <summary>
    /// 一定時間 (ms) で自ら閉じる通知。タイマーがフォームを破棄するので、呼び出しごとに新しい FormInfBase を作る。
    /// </summary>
    internal static class FormInf
    {
        internal static void ShowDialog(string message, MessageBoxIcon msgBoxIcon, int displayTime)
        {
            // A null owner leaves the notification without an owner window.
            ShowDialog(null, message, msgBoxIcon, displayTime);
        }

        internal static void ShowDialog(IWin32Window owner, string message, MessageBoxIcon msgBoxIcon, int displayTime)
        {
            // The using disposes the form once the modal ShowDialog has returned.
            using var f = new FormInfBase();
            f.ShowDialog(owner, message, msgBoxIcon, displayTime);
        }

        internal static Form Show(string message, MessageBoxIcon msgBoxIcon, int displayTime)
        {
            return Show(null, message, msgBoxIcon, displayTime);
        }

        /// <summary>表示したフォーム (表示時間が過ぎると破棄される) を返す。</summary>
        internal static Form Show(Form owner, string message, MessageBoxIcon msgBoxIcon, int displayTime)
        {
            // There is no using here because Show returns at once, and disposing the form would
            // close it before the caller gets it.
            var f = new FormInfBase();
            f.Show(owner, message, msgBoxIcon, displayTime);
            return f;
        }
    }
}

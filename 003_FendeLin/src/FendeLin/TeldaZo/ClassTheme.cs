/*
 * Supplies the colors the forms use under a light or dark app theme. GetAppsUseLightTheme must be
 * called first: it reads the current setting through KsFunc, stores it and flags whether it
 * changed since the last call. Until then every property returns its light color. Most colors are
 * light colors passed through GetThemeColor, which inverts their brightness for the dark theme,
 * while a few use fixed per-theme pairs.
 */
using System.Drawing;

namespace FendeLin.TeldaZo
{
    internal class ClassTheme
    {
        /// <summary>色をテーマに合わせて変化させる</summary>
        /// <param name="appsUseLightTheme">0:*DarkTheme(BlackOrange) 1:*WhiteTheme(OriginalColor)</param>
        private Color GetThemeColor(int appsUseLightTheme, Color lightColor)
        {
            // For 0 the luma channel is inverted while the chroma is kept, so brightness flips but
            // the hue stays. The value 1, and any other value including the unset -1, returns the
            // color unchanged.
            switch (appsUseLightTheme)
            {
                case 0:
                    ColorYCrCb tmp = KsFunc.YCrCbFromColor(lightColor);
                    tmp.Y = 255 - tmp.Y;
                    return KsFunc.ColorFromColorYCrCb(tmp);
                case 1:
                    return lightColor;
                default:
                    return lightColor;
            }
        }

        internal bool IsChanged { get; set; }

        /// <summary>アプリ内で優先される色テーマを検出し AppsUseLightTheme をセットする</summary>
        internal int GetAppsUseLightTheme()
        {
            // LastAppsUseLightTheme starts at -1, so the first call flags a change for a reading
            // of 0 or 1. IsChanged reflects only the latest call.
            AppsUseLightTheme = KsFunc.GetAppsUseLightTheme();
            if(LastAppsUseLightTheme != AppsUseLightTheme) 
            {
                LastAppsUseLightTheme = AppsUseLightTheme;
                IsChanged = true;
            }
            else
            {
                IsChanged = false;
            }
            return AppsUseLightTheme;
        }

        internal Color FormBackColorPink { get { return GetThemeColor(AppsUseLightTheme, Color.FromArgb(255, 192, 255)); } }
        internal Color FormBackColorLightBlue { get { return GetThemeColor(AppsUseLightTheme, Color.FromArgb(192, 255, 255)); } }
        internal Color FormBackColorBeige { get { return GetThemeColor(AppsUseLightTheme, Color.FromArgb(255, 224, 192)); } }

        /// <summary>メイン画面 TextBox の背景色</summary>
        internal Color DisplayBackColor { get { return GetThemeColor(AppsUseLightTheme, Color.White); } }

        /// <summary>メイン画面 TextBox の文字色</summary>
        internal Color DisplayForeColor { get { return GetThemeColor(AppsUseLightTheme, Color.Black); } }

        /// <summary>
        /// The title bar uses fixed colors per theme, dark gray in dark mode, instead of an
        /// inverted light color.
        /// </summary>
        internal Color raltaLia1_TitleBar_BackColor
        {
            get
            {
                switch (AppsUseLightTheme)
                {
                    case 0:
                        return Color.DarkGray;
                    case 1:
                        return Color.FromArgb(247, 248, 250);
                    default:
                        return Color.FromArgb(247, 248, 250);
                }
            }
        }

        /// <summary>MsgBox labelInvalidPassword の文字色</summary>
        internal Color labelInvalidPassword_ForeColor
        {
            // The dark theme swaps this label's text and background colors: white on orange-red
            // becomes orange-red on white.
            get
            {
                switch (AppsUseLightTheme)
                {
                    case 0:
                        return Color.OrangeRed;
                    case 1:
                        return Color.White;
                    default:
                        return Color.White;
                }
            }
        }

        /// <summary>MsgBox labelInvalidPassword の背景色</summary>
        internal Color labelInvalidPassword_BackColor
        {
            get
            {
                switch (AppsUseLightTheme)
                {
                    case 0:
                        return Color.White;
                    case 1:
                        return Color.OrangeRed;
                    default:
                        return Color.OrangeRed;
                }
            }
        }

        internal Color FormProgress_BackColor { get { return GetThemeColor(AppsUseLightTheme, Color.FromArgb(192, 192, 255)); } }

        /// <summary>ファイル一覧の指定箇所へ移動を指示するときに使われる文字色（対象の文字上に表示されるため前景色と同色にしない）</summary>
        internal Color PositionColor
        {
            get
            {
                switch (AppsUseLightTheme)
                {
                    case 0:
                        return Color.DarkRed;
                    case 1:
                        return Color.Lavender;
                    default:
                        return Color.Lavender;
                }
            }
        }

        private int LastAppsUseLightTheme = -1;
        private int AppsUseLightTheme { get; set; } = -1;
    }
}

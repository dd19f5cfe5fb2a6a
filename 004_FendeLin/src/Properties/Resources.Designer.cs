namespace FendeLin.Properties {
    using System;

    /// <summary>
    /// FormMsgBox のアイコン画像 (MessageBoxIcon の種類ごと)。
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources() {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("FendeLin.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static System.Drawing.Bitmap _16 => (System.Drawing.Bitmap)ResourceManager.GetObject("_16", resourceCulture);

        internal static System.Drawing.Bitmap _32 => (System.Drawing.Bitmap)ResourceManager.GetObject("_32", resourceCulture);

        internal static System.Drawing.Bitmap _48 => (System.Drawing.Bitmap)ResourceManager.GetObject("_48", resourceCulture);

        internal static System.Drawing.Bitmap _64 => (System.Drawing.Bitmap)ResourceManager.GetObject("_64", resourceCulture);
    }
}

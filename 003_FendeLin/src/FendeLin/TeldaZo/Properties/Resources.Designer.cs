namespace FendeLin.TeldaZo.Properties {
    using System;
    
    
    /// <summary>
    ///   ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder クラスが ResGen
    // または Visual Studio のようなツールを使用して自動生成されました。
    // メンバーを追加または削除するには、.ResX ファイルを編集して、/str オプションと共に
    // ResGen を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("FendeLin.TeldaZo.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   現在のスレッドの CurrentUICulture プロパティをオーバーライドし、
        ///   すべての厳密に型指定されたリソース参照ルックアップに対して、そのプロパティを使用します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   7Zip_doesn't_exist に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string _7Zip_doesn_t_exist {
            get {
                return ResourceManager.GetString("_7Zip_doesn't_exist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   An_unexpected_error_has_occurred に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string An_unexpected_error_has_occurred {
            get {
                return ResourceManager.GetString("An_unexpected_error_has_occurred", resourceCulture);
            }
        }
        
        /// <summary>
        ///   An_update に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string An_update {
            get {
                return ResourceManager.GetString("An_update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Browse_to_the_TeldaZohiver_page に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Browse_to_the_TeldaZohiver_page {
            get {
                return ResourceManager.GetString("Browse_to_the_TeldaZohiver_page", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Canceled_by_the_user に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Canceled_by_the_user {
            get {
                return ResourceManager.GetString("Canceled_by_the_user", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Cannot_create_a_file_that_directory に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Cannot_create_a_file_that_directory {
            get {
                return ResourceManager.GetString("Cannot_create_a_file_that_directory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Check_update に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Check_update {
            get {
                return ResourceManager.GetString("Check_update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Checking_update に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Checking_update {
            get {
                return ResourceManager.GetString("Checking_update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Contains_a_colon に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Contains_a_colon {
            get {
                return ResourceManager.GetString("Contains_a_colon", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Copied_to_Clipboard に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Copied_to_Clipboard {
            get {
                return ResourceManager.GetString("Copied_to_Clipboard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Create_by_drop に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Create_by_drop {
            get {
                return ResourceManager.GetString("Create_by_drop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Defined_maximum_length に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Defined_maximum_length {
            get {
                return ResourceManager.GetString("Defined_maximum_length", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Different_from_the_password に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Different_from_the_password {
            get {
                return ResourceManager.GetString("Different_from_the_password", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Do_you_want_to_overwrite1 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Do_you_want_to_overwrite1 {
            get {
                return ResourceManager.GetString("Do_you_want_to_overwrite1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Do_you_want_to_overwrite2 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Do_you_want_to_overwrite2 {
            get {
                return ResourceManager.GetString("Do_you_want_to_overwrite2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Do_you_want_to_update に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Do_you_want_to_update {
            get {
                return ResourceManager.GetString("Do_you_want_to_update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Does_not_have_the_permissions に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Does_not_have_the_permissions {
            get {
                return ResourceManager.GetString("Does_not_have_the_permissions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Failed_to_launch_the_browser に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Failed_to_launch_the_browser {
            get {
                return ResourceManager.GetString("Failed_to_launch_the_browser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   (アイコン) に類似した型 System.Drawing.Icon のローカライズされたリソースを検索します。
        /// </summary>
        internal static System.Drawing.Icon EvrenexBlue {
            get {
                object obj = ResourceManager.GetObject("EvrenexBlue", resourceCulture);
                return ((System.Drawing.Icon)(obj));
            }
        }
        
        /// <summary>
        ///   Key に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Key {
            get {
                return ResourceManager.GetString("Key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Link_files_cannot_be_selected に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Link_files_cannot_be_selected {
            get {
                return ResourceManager.GetString("Link_files_cannot_be_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   LogFile に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string LogFile {
            get {
                return ResourceManager.GetString("LogFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Make7z に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Make7z {
            get {
                return ResourceManager.GetString("Make7z", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Make7zEnc に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Make7zEnc {
            get {
                return ResourceManager.GetString("Make7zEnc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   MakeISO に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string MakeISO {
            get {
                return ResourceManager.GetString("MakeISO", resourceCulture);
            }
        }
        
        /// <summary>
        ///   MakeZip に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string MakeZip {
            get {
                return ResourceManager.GetString("MakeZip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   MakeZipEnc に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string MakeZipEnc {
            get {
                return ResourceManager.GetString("MakeZipEnc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   No_password_has_been に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string No_password_has_been {
            get {
                return ResourceManager.GetString("No_password_has_been", resourceCulture);
            }
        }
        
        /// <summary>
        ///   No_update に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string No_update {
            get {
                return ResourceManager.GetString("No_update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Now_Loading に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Now_Loading {
            get {
                return ResourceManager.GetString("Now_Loading", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Only_one_folder_can_be_selected に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Only_one_folder_can_be_selected {
            get {
                return ResourceManager.GetString("Only_one_folder_can_be_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Open_the_download_page に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Open_the_download_page {
            get {
                return ResourceManager.GetString("Open_the_download_page", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Passwords_larger_than_99 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Passwords_larger_than_99 {
            get {
                return ResourceManager.GetString("Passwords_larger_than_99", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Please_install に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Please_install {
            get {
                return ResourceManager.GetString("Please_install", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Please_install2 に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Please_install2 {
            get {
                return ResourceManager.GetString("Please_install2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Please_reboot_to_change_the_language に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Please_reboot_to_change_the_language {
            get {
                return ResourceManager.GetString("Please_reboot_to_change_the_language", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Please_select_the_folder に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Please_select_the_folder {
            get {
                return ResourceManager.GetString("Please_select_the_folder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Processing に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Processing {
            get {
                return ResourceManager.GetString("Processing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   ptest に類似した型 System.Byte[] のローカライズされたリソースを検索します。
        /// </summary>
        internal static byte[] ptest {
            get {
                object obj = ResourceManager.GetObject("ptest", resourceCulture);
                return ((byte[])(obj));
            }
        }
        
        /// <summary>
        ///   Same_name に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Same_name {
            get {
                return ResourceManager.GetString("Same_name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Save_to_file に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Save_to_file {
            get {
                return ResourceManager.GetString("Save_to_file", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Set_the_file_name に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Set_the_file_name {
            get {
                return ResourceManager.GetString("Set_the_file_name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Settings に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string Settings {
            get {
                return ResourceManager.GetString("Settings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_folder_is_invalid に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_folder_is_invalid {
            get {
                return ResourceManager.GetString("The_folder_is_invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_Iso_file_is_being_used_by_another_process に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_Iso_file_is_being_used_by_another_process {
            get {
                return ResourceManager.GetString("The_Iso_file_is_being_used_by_another_process", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_path_is_invalid に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_path_is_invalid {
            get {
                return ResourceManager.GetString("The_path_is_invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_process_has_been_cancelled に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_process_has_been_cancelled {
            get {
                return ResourceManager.GetString("The_process_has_been_cancelled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_process_has_failed に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_process_has_failed {
            get {
                return ResourceManager.GetString("The_process_has_failed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   The_process_was_successful に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string The_process_was_successful {
            get {
                return ResourceManager.GetString("The_process_was_successful", resourceCulture);
            }
        }
    }
}

/*
 * Holds the updater's run settings as static state parsed from the command line: a command, a
 * settings folder, and either a URL or an automatic-install flag. GetCommandArgs must run before
 * anything reads these values; Program calls it first and then branches on Command.
 */
namespace FendeLin.KsUpdate;

internal class ClassKsUpdate
{
	#region プロパティ

	//-------------------
	// コマンド
	//-------------------
	internal static string Command { get; set; } = string.Empty;

	//-------------------
	// KsUpdateのパス
	//-------------------
	internal static string EnvPath { get; set; } = string.Empty;

	//-------------------
	// URL
	//-------------------
	internal static string Url { get; set; } = string.Empty;

	//-------------------
	// 自動インストールの場合Ture
	//-------------------
	internal static bool InstalledAutomatically { get; set; } = false;

	internal static string UpdateInfPath
	{
		get
		{
			// Joins EnvPath, after KsFunc.AddDirectorySeparatorChar, with the fixed name
			// update_inf.xml.
			return KsFunc.AddDirectorySeparatorChar(EnvPath) + "update_inf.xml";
		}
	}

	//-------------------
	// インスタンス宣言
	//-------------------
	internal static KsLog C_KsLog { get; set; }
	internal static string UICultureName = System.Globalization.CultureInfo.CurrentUICulture.Name;

	#endregion

	#region メソッド

	//++++++++++++++++++++++++++++++
	/// <summary>
	/// コマンド引数を取得する
	/// </summary>
	/// <param name="CommandArgs"></param>
	//++++++++++++++++++++++++++++++
	internal static void GetCommandArgs(string[] CommandArgs)
	{
		// 実行モード
		Command = KsFunc.NVL<string>(CommandArgs.Length > 0 ? CommandArgs[0] : null, string.Empty);
		// Updateのパス
		EnvPath = KsFunc.WithOutQuote(KsFunc.NVL<string>(CommandArgs.Length > 1 ? CommandArgs[1] : null, string.Empty), '\"');
		// URL。自動合場合はフラグ
		var UrlOrInstalledAutomatically = KsFunc.WithOutQuote(KsFunc.NVL<string>(CommandArgs.Length > 2 ? CommandArgs[2] : null, string.Empty), '\"');

		// Any other command leaves Url and InstalledAutomatically at their earlier values; Program
		// rejects such commands afterwards.
		switch (Command)
		{
			case "ExecDownloadInf":
				// URL
				Url = UrlOrInstalledAutomatically;
				// 自動インストールではない
				InstalledAutomatically = false;
				break;

			case "ExecUpdate":
				// URLは設定しない
				Url = string.Empty;

				// 自動インストール
				if (UrlOrInstalledAutomatically == "true")
				{
					InstalledAutomatically = true;
				}
				else
				{
					InstalledAutomatically = false;
				}

				break;
		}
	}

	#endregion
}

/*
 * Entry point of the updater. It sets up Windows Forms, exits at once if another instance is
 * running, parses the arguments into ClassKsUpdate and starts logging into the EnvPath folder.
 * After checking that EnvPath exists, it runs FormDownloadInf for ExecDownloadInf or FormUpdate
 * for ExecUpdate. Any other command, or a missing folder, shows a localized error box, logs the
 * reason and returns. Order matters: arguments must be parsed before the logger is pointed at
 * EnvPath, and the logger must exist before ShowErrorAndLog uses it.
 */
using System.Text;

namespace FendeLin.KsUpdate;

//****************************************
/// <summary>
/// アプリケーションコア
/// </summary>
//****************************************
static class Program
{
	//=========================================================
	/// <summary>
	/// プロジェクトで指定したスタートアップオブジェクトから
	/// このアプリケーションのメイン エントリ ポイントが呼び出されます。
	/// </summary>
	//=========================================================
	[STAThread]
	static void Main(string[] CommandArgs)
	{
		//------------------------------
		// 高DPIモードの設定
		//------------------------------
		Application.SetHighDpiMode(HighDpiMode.DpiUnaware);

		//------------------------------
		// ユーザーインターフェイスの視覚効果をシステムで設定されているスタイルに設定
		//------------------------------
		Application.EnableVisualStyles();

		//------------------------------
		// コントロールの既定値としてGDI+テキスト描画のレンダリングを使用
		//------------------------------
		Application.SetCompatibleTextRenderingDefault(false);

		//----------------------------------------
		//----------------------------------------
		// 2重チェック
		//----------------------------------------
		//----------------------------------------

		if (KsFunc.IsDoubleStart())
		{
			// No message loop is running yet, so the return that follows is what actually ends the
			// process.
			Application.Exit();
			return;
		}

		ClassKsUpdate.GetCommandArgs(CommandArgs);

		//----------------------------------------
		// ログ、エラーメッセージ出力
		//----------------------------------------
		ClassKsUpdate.C_KsLog = new KsLog();
		ClassKsUpdate.C_KsLog.IsDisplayAlerts = true;

		// ログの出力先を指定しないとエラーメッセージが表示しない
		ClassKsUpdate.C_KsLog.LogPath = ClassKsUpdate.EnvPath;

		// The handlers are installed before either form runs, so exceptions from the forms are
		// shown and logged.
		ClassKsUpdate.C_KsLog.AddHandlers();
		ClassKsUpdate.C_KsLog.WriteLogExecTime();

		switch (ClassKsUpdate.Command)
		{
			case "ExecDownloadInf":
				// 設定情報保存フォルダ存在チェック
				if (Directory.Exists(ClassKsUpdate.EnvPath) == false)
				{
					ShowErrorAndLog("EnvPath does not Exists.");

					Application.Exit();
					return;
				}

				//----------------------------------------
				// フォームの開始
				//----------------------------------------
				Application.Run(new FormDownloadInf());
				break;

			case "ExecUpdate":
				// 設定情報保存フォルダ存在チェック
				if (Directory.Exists(ClassKsUpdate.EnvPath) == false)
				{
					ShowErrorAndLog("EnvPath does not Exists.");

					Application.Exit();
					return;
				}

				//----------------------------------------
				// フォームの開始
				//----------------------------------------
				Application.Run(new FormUpdate());
				break;

			default:
				ShowErrorAndLog("Illegal Command.");

				Application.Exit();
				return;
		}
	}

	#region メソッド

	private static void ShowErrorAndLog(string message)
	{
		var messageBld = new StringBuilder();
		messageBld.Clear();
		if (ClassKsUpdate.UICultureName.StartsWith("ja"))
		{
			messageBld.AppendLine("ご迷惑をお掛けします。");
			messageBld.AppendLine("予期せぬエラーが発生しました。");
		}
		else
		{
			messageBld.AppendLine("We're sorry,");
			messageBld.AppendLine("An unexpected error has occurred.");
		}

		// The box shows only generic text, titled with the app name and version from KsFunc; the
		// specific reason goes to the log alone.
		MessageBox.Show(messageBld.ToString(), KsFunc.ThisAppName() + " Ver." + KsFunc.ThisAssemblyVersion(), MessageBoxButtons.OK, MessageBoxIcon.Error);
		ClassKsUpdate.C_KsLog.WriteLog(message, "", "");
	}

	#endregion
}

/*
 * Appends timestamped records to a monthly UTF-8 log file and installs process-wide handlers for
 * unhandled exceptions. Every public write ends in WriteLog(title, message1, message2), which
 * builds the file name from LogPath and LogFileName, fills either one from the current directory
 * or the entry assembly name when it is empty, and swallows exceptions raised while building or
 * writing. The exception overloads first flatten the message, stack trace, target method name and
 * source into text. AddHandlers wires ThreadException and UnhandledException; both handlers can
 * show a localized message box, then log, then end the process with exit code -1.
 */
using System.Text;

namespace FendeLin;

//****************************************
/// <summary>
/// ログ出力
/// </summary>
//****************************************
public class KsLog
{
	//-----
	// インスタンス宣言

	public string LogFileName { get; set; } = string.Empty;
	/// <summary>
	/// Backing field for LogPath: the setter stores the value after
	/// KsFunc.RemoveDirectorySeparatorChar, and WriteLog passes it through
	/// KsFunc.AddDirectorySeparatorChar before appending the file name.
	/// </summary>
	private string LogPathA = string.Empty;
	public string LogPath
	{
		get
		{
			return LogPathA;
		}

		set
		{
			LogPathA = KsFunc.RemoveDirectorySeparatorChar(value);
		}
	}
	public bool IsDisplayAlerts { get; set; } = true;
	/// <summary>
	/// Captured once when the instance is created; the handlers show Japanese text when it starts
	/// with ja and English otherwise.
	/// </summary>
	private string UICultureName = System.Globalization.CultureInfo.CurrentUICulture.Name;

	#region メソッド

	//===============================
	/// <summary>
	/// 起動ログを出力する
	/// </summary>
	//===============================
	public void WriteLogExecTime()
	{
		try
		{
			var LogMessageBld = new StringBuilder();
			LogMessageBld.Clear();

			LogMessageBld.Append("起動 Ver.");
			// Without an entry assembly the record holds only the prefix text; it is written as a
			// single title with empty messages.
			if (System.Reflection.Assembly.GetEntryAssembly() != null)
			{
				LogMessageBld.Append(System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString());
			}

			WriteLog(LogMessageBld.ToString(), "", "");
		}
		catch (Exception)
		{

		}
	}

	//===============================
	/// <summary>
	/// ログを出力する
	/// </summary>
	/// <param name="title">タイトル</param>
	/// <param name="message1">メッセージ１</param>
	/// <param name="message2">メッセージ２</param>
	//===============================
	public void WriteLog(string title, string message1 = "", string message2 = "")
	{
		// Calling DoEvents before and after the write lets pending window messages run, so the UI
		// keeps responding around the file I/O.
		Application.DoEvents();

		try
		{
			var LogFilePathNameBld = new StringBuilder();

			if (string.IsNullOrEmpty(LogPath))
			{
				LogPath = Environment.CurrentDirectory;
			}

			if (string.IsNullOrEmpty(LogFileName))
			{
				LogFileName = System.IO.Path.GetFileName(System.Reflection.Assembly.GetEntryAssembly().Location);
				LogFileName = LogFileName.Replace('.', '_');
			}

			LogFilePathNameBld.Clear();
			LogFilePathNameBld.Append(KsFunc.AddDirectorySeparatorChar(LogPath));
			LogFilePathNameBld.Append(LogFileName);
			LogFilePathNameBld.Append('_');
			// The year and month in the name start a new file each calendar month, for example
			// Foo_exe_ followed by six digits and .log.
			LogFilePathNameBld.Append(DateTime.Now.ToString("yyyyMM"));
			LogFilePathNameBld.Append(".log");
			// Passing true opens in append mode and creates the file when it does not exist.
			var sw = new System.IO.StreamWriter(LogFilePathNameBld.ToString(), true, System.Text.Encoding.UTF8);

			var LogMessageBld = new StringBuilder();
			LogMessageBld.Clear();

			// A record is timestamp;title, and each non-empty message starts on its own line after
			// a ';'. The closing AppendLine plus WriteLine leave a blank line between records.
			LogMessageBld.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
			LogMessageBld.Append(';');
			LogMessageBld.Append(title);
			if (string.IsNullOrEmpty(message1) == false)
			{
				LogMessageBld.AppendLine(";");
				LogMessageBld.Append(message1);
			}

			if (string.IsNullOrEmpty(message2) == false)
			{
				LogMessageBld.AppendLine(";");
				LogMessageBld.Append(message2);
			}

			LogMessageBld.AppendLine(";");

			sw.WriteLine(LogMessageBld.ToString());
			sw.Close();
			sw.Dispose();
		}
		catch (Exception)
		{

		}
		Application.DoEvents();
	}

	//===============================
	/// <summary>
	/// 例外をログに記録する
	/// </summary>
	/// <param name="title">タイトル</param>
	/// <param name="ex">例外</param>
	//===============================
	public void WriteLog(string title, Exception ex)
	{
		try
		{
			var message1Bld = new StringBuilder();
			message1Bld.Clear();
			// The exception is dereferenced inside the try, so a null argument is dropped quietly
			// instead of thrown.
			message1Bld.AppendLine(ex.Message);
			message1Bld.AppendLine(ex.StackTrace);
			// TargetSite is null for an exception that was never thrown, so an empty line is
			// written in its place.
			message1Bld.AppendLine(ex.TargetSite == null ? string.Empty : ex.TargetSite.Name);
			message1Bld.AppendLine(ex.Source);

			WriteLog(title, message1Bld.ToString(), "");
		}
		catch (Exception)
		{

		}
	}

	//===============================
	/// <summary>
	/// 例外をログに記録する
	/// </summary>
	/// <param name="ex">例外</param>
	//===============================
	public void WriteLog(Exception ex)
	{
		try
		{
			var message1Bld = new StringBuilder();
			message1Bld.Clear();
			message1Bld.AppendLine(ex.Message);
			message1Bld.AppendLine(ex.StackTrace);
			message1Bld.AppendLine(ex.TargetSite == null ? string.Empty : ex.TargetSite.Name);
			message1Bld.AppendLine(ex.Source);

			// With no separate title, the flattened exception text itself follows the timestamp as
			// the title.
			WriteLog(message1Bld.ToString(), "", "");
		}
		catch (Exception)
		{

		}
	}

	//===============================
	/// <summary>
	/// アプリケーション例外イベントハンドラの設定
	/// </summary>
	//===============================
	public void AddHandlers()
	{
		// ThreadException covers exceptions on Windows Forms UI threads, and UnhandledException
		// covers the others; each call to AddHandlers subscribes both handlers again.
		Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);
		AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(Application_UnhandledException);
	}

	//===============================
	/// <summary>
	/// スレッド例外ハンドル
	/// </summary>
	//===============================
	public void Application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
	{
		var message1Bld = new StringBuilder();

		if (IsDisplayAlerts)
		{
			message1Bld.Clear();
			if (UICultureName.StartsWith("ja"))
			{
				message1Bld.AppendLine("ご迷惑をお掛けします。");
				message1Bld.AppendLine("予期せぬエラーが発生しました。");
			}
			else
			{
				message1Bld.AppendLine("We're sorry,");
				message1Bld.AppendLine("An unexpected error has occurred.");
			}

			message1Bld.AppendLine(e.Exception.Message);
			MessageBox.Show(message1Bld.ToString(), "ThreadException", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		WriteLog("ThreadException", e.Exception);

		// Ends the process right after logging so that the application never continues after the
		// exception.
		Environment.Exit(-1);
	}

	//===============================
	/// <summary>
	/// 未処理例外ハンドル
	/// </summary>
	//===============================
	public void Application_UnhandledException(object sender, UnhandledExceptionEventArgs e)
	{
		var ex = (Exception)e.ExceptionObject;
		var message1Bld = new StringBuilder();

		if (e != null && IsDisplayAlerts)
		{
			message1Bld.Clear();
			if (UICultureName.StartsWith("ja"))
			{
				message1Bld.AppendLine("ご迷惑をお掛けします。");
				message1Bld.AppendLine("予期せぬエラーが発生しました。");
			}
			else
			{
				message1Bld.AppendLine("We're sorry,");
				message1Bld.AppendLine("An unexpected error has occurred.");
			}

			message1Bld.AppendLine(ex.Message);
			MessageBox.Show(message1Bld.ToString(), "UnhandledException", MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		WriteLog("UnhandledException", ex);

		// Exits with the same code, -1, as the thread exception handler.
		Environment.Exit(-1);
	}

	#endregion
}

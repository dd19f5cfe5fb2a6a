namespace FendeLin.Crypt;

/// <summary>
/// イベントハンドラデリゲート
/// </summary>
/// <param name="sender">呼出し元</param>
public delegate void EventHandler(object sender);

/// <summary>
/// 進捗付イベントハンドラデリゲート
/// </summary>
/// <param name="sender">呼出し元</param>
/// <param name="e">進捗を含めた引数</param>
public delegate void ProgressEventHandler(object sender, ProgressEventArgs e);

/// <summary>
/// 進捗の引数。FileLength は残りのバイト数、Cancel を true にすると中断する。
/// </summary>
public class ProgressEventArgs : System.EventArgs
{
    public long FileLength { get; set; }
    public bool Cancel { get; set; }
}

/// <summary>
/// 暗号化ファイルに格納されているファイル名、作成日時、最終アクセス日時、最終更新日時、付加メモ
/// </summary>
public class StoredFileInfo
{
    public string FileName { get; set; } = string.Empty;
    public DateTime CreationTime { get; set; }
    public DateTime LastAccessTime { get; set; }
    public DateTime LastWriteTime { get; set; }
    public string Note { get; set; } = string.Empty;
}

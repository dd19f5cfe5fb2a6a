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

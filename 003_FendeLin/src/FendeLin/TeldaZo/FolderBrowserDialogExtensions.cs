namespace FendeLin.TeldaZo;

/// <summary>
/// net48's FolderBrowserDialog has no InitialDirectory: there the dialog opens at SelectedPath.
/// </summary>
internal static class FolderBrowserDialogExtensions
{
    extension(FolderBrowserDialog dialog)
    {
        internal string InitialDirectory
        {
            get => dialog.SelectedPath;
            set => dialog.SelectedPath = value;
        }
    }
}

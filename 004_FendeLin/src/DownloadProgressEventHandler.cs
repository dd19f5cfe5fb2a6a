/*
 * Declares the callback signature for download progress, carrying DownloadProgressEventArgs.
 */
namespace FendeLin;

internal delegate void DownloadProgressEventHandler(object sender, DownloadProgressEventArgs e);

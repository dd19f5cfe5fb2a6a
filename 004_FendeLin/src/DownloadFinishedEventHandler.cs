/*
 * Declares the callback signature for a finished download, carrying DownloadFinishedEventArgs.
 */
namespace FendeLin;

internal delegate void DownloadFinishedEventHandler(object sender, DownloadFinishedEventArgs e);

/*
 * Starts a download of Url into SaveFileName and reports the outcome through CopyProgressInfo's
 * finished event. Cancel stops a running download through the token source that each start
 * creates.
 */
namespace FendeLin;

using System;
using System.IO;
using System.Net.Http;
using System.Threading;

internal class KsDownloadUrlAsync
{
    internal string Url { get; set; } = string.Empty;

    internal string SaveFileName { get; set; } = string.Empty;

    /// <summary>
    /// Counted in seconds and passed to the HTTP client timeout, so 300 means five minutes.
    /// </summary>
    internal int Timeout { get; set; } = 5 * 60;

    internal CopyProgressInfo CopyProgressInfo = new();

    internal CancellationTokenSource? TokenSource;

    internal async void DownloadFileAsync()
    {
        // Resetting the total also raises a progress event that reports zero.
        this.CopyProgressInfo.BytesTransfered = 0;

        if (File.Exists(this.SaveFileName))
        {
            try
            {
                File.Delete(this.SaveFileName);
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                // If an existing file cannot be removed, the attempt ends as not complete before
                // any request is made.
                this.CopyProgressInfo.OnFinished(false);
                return;
            }
        }

        this.TokenSource = new CancellationTokenSource();
        var cancellationToken = this.TokenSource.Token;

        if (await KsDownloadUrlAsyncSub.DownloadFileAsync(this.Url, this.SaveFileName, this.Timeout, cancellationToken, this.CopyProgressInfo) == true)
        {
            this.CopyProgressInfo.OnFinished(true);
        }
        else
        {
            this.CopyProgressInfo.OnFinished(false);
        }
    }

    internal void Cancel()
    {
        if (this.TokenSource != null)
        {
            this.TokenSource.Cancel();
        }
    }
}

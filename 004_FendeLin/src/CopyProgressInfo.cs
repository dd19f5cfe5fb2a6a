/*
 * Counts the bytes copied during a download and raises a progress event each time the running
 * total is an exact multiple of 10240 bytes, passing the total in kilobytes. A finished event
 * reports whether the download completed. The same event-args objects are reused for every raise.
 */
namespace FendeLin;

using System;

internal class CopyProgressInfo
{
    private long BytesTransferedA;

    internal long BytesTransfered 
    { 
        get => this.BytesTransferedA;
        set 
        {
            this.BytesTransferedA = value;

            // Example: a total of 20480 passes the check and reports 20, while 15000 raises
            // nothing. Setting the total to 0 also raises an event, which reports 0.
            if (this.BytesTransferedA % (10 * 1024) == 0)
            {
                this.progressArgs.FileLength = this.BytesTransferedA/ 1024;
                this.OnProgress(this.progressArgs);
            }
        }
    }

    internal event DownloadFinishedEventHandler? DownloadFinishedEvent;
    private DownloadFinishedEventArgs finishedArgs = new();

    internal void OnFinished(bool complete)
    {
        if (this.DownloadFinishedEvent != null)
        {
            this.finishedArgs.Complete = complete;
            this.DownloadFinishedEvent(this, this.finishedArgs);
        }
    }

    internal event DownloadProgressEventHandler? DownloadProgressEvent;
    private DownloadProgressEventArgs progressArgs = new();

    private void OnProgress(DownloadProgressEventArgs e)
    {
        if (this.DownloadProgressEvent != null)
        {
            this.DownloadProgressEvent(this, e);
        }
    }
}

internal class DownloadProgressEventArgs : EventArgs
{
    public long FileLength = 0;
}

internal class DownloadFinishedEventArgs : EventArgs
{
    public bool Complete = false;
}

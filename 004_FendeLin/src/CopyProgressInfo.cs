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

            // Progress fires only when the running total lands exactly on a multiple of 10240;
            // with 1024-byte reads of varying size, some multiples may be skipped.
            if (this.BytesTransferedA % (10 * 1024) == 0)
            {
                // Reported in whole kilobytes: 20480 bytes gives 20.
                this.ex2.FileLength = this.BytesTransferedA/ 1024;
                this.OnProgress(this.ex2);
            }
        }
    }

    internal event DownloadFinishedEventHandler? DownloadFinishedEvent;
    /// <summary>
    /// One args instance is reused for every event, so handlers should copy values they keep.
    /// </summary>
    private DownloadFinishedEventArgs ex1 = new();

    internal void OnFinished(bool complete)
    {
        if (this.DownloadFinishedEvent != null)
        {
            this.ex1.Complete = complete;
            this.DownloadFinishedEvent(this, this.ex1);
        }
    }

    internal event DownloadProgressEventHandler? DownloadProgressEvent;
    private DownloadProgressEventArgs ex2 = new();

    private void OnProgress(DownloadProgressEventArgs ex2)
    {
        if (this.DownloadProgressEvent != null)
        {
            this.DownloadProgressEvent(this, ex2);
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

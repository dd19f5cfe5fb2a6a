/*
 * Downloads a URL to a file with a new HttpClient and streams the body through a copy loop that
 * adds each read's size to CopyProgressInfo. It returns false instead of throwing on any failure.
 */
namespace FendeLin;

using System;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;

internal static class KsDownloadUrlAsyncSub
{
    internal static async Task<bool> DownloadFileAsync(string Url, string SaveFileName, int Timeout, CancellationToken cancellationToken, CopyProgressInfo copyProgressInfo)
    {
        HttpClient httpClient = new();

        httpClient.Timeout = new TimeSpan(0, 0, Timeout);

        try
        {
            // Returning as soon as the headers arrive lets the body be read as a stream rather
            // than buffered whole.
            var response = await httpClient.GetAsync(Url, HttpCompletionOption.ResponseHeadersRead);

            if (!response.IsSuccessStatusCode)
            {
                return false;
            }

            using (var fileStream = File.Create(SaveFileName))
            {
                using (var httpStream = await response.Content.ReadAsStreamAsync())
                {
                    await httpStream.CopyToAsync(fileStream, 1024, copyProgressInfo, cancellationToken);
                    fileStream.Flush();
                        
                    return true;
                }
            }
        }
        catch
        {
            // Any exception lands here, including cancellation raised by the copy loop, and a
            // partly written file is removed.
            if (File.Exists(SaveFileName))
            {
                File.Delete(SaveFileName);
            }
            
            return false;
        }
    }

    internal static async Task CopyToAsync(this Stream fromStream, Stream destination, int bufferSize, CopyProgressInfo copyProgressInfo, CancellationToken cancellationToken)
    {
        var buffer = new byte[bufferSize];

        int bytesRead;
        // Each read returns at most bufferSize bytes, and returns 0 only at the end of the stream,
        // which ends the loop.
        while ((bytesRead = await fromStream.ReadAsync(buffer, cancellationToken)) != 0)
        {
            copyProgressInfo.BytesTransfered += bytesRead;

            await destination.WriteAsync(buffer.AsMemory(0, bytesRead), cancellationToken);
        }
    }
}

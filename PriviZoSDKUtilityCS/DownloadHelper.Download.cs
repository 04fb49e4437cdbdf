namespace PriviZo.SDK.Utility
{
    using System;
    using System.IO;
    using System.Net;

    public sealed partial class DownloadHelper
    {
        /// <summary>
        /// Downloads url into savePath + suffix and renames it to savePath once complete. With
        /// isAcceptRanges a partial file left by an earlier run is resumed with a Range request.
        /// The timeout is in seconds. DownloadCompleted is raised once, with the result.
        /// </summary>
        public void Download(string url, string savePath, bool isAcceptRanges, int timeout)
        {
            this.m_url = url;
            this.m_savepath = savePath;
            this.m_acceptranges = isAcceptRanges;
            this.m_timeout = timeout;
            this.isdone = false;
            Exception error = null;
            string partPath = savePath + this.suffix;
            try
            {
                long start = (isAcceptRanges && File.Exists(partPath)) ? new FileInfo(partPath).Length : 0;
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                request.Timeout = timeout * 1000;
                request.ReadWriteTimeout = timeout * 1000;
                if (start > 0)
                {
                    request.AddRange(start);
                }
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    // A server that ignores the range sends the whole file again.
                    if (response.StatusCode != HttpStatusCode.PartialContent)
                    {
                        start = 0;
                    }
                    long total = response.ContentLength < 0 ? -1 : start + response.ContentLength;
                    using (Stream input = response.GetResponseStream())
                    using (FileStream output = new FileStream(partPath, start > 0 ? FileMode.Append : FileMode.Create))
                    {
                        byte[] buffer = new byte[this.m_buffer];
                        long received = start;
                        int count;
                        while ((count = input.Read(buffer, 0, buffer.Length)) > 0)
                        {
                            output.Write(buffer, 0, count);
                            received += count;
                            if (this.DownloadProgress != null)
                            {
                                this.DownloadProgress(this, new DownloadProgressEventArgs(received, total));
                            }
                        }
                    }
                }
                if (File.Exists(savePath))
                {
                    File.Delete(savePath);
                }
                File.Move(partPath, savePath);
                this.isdone = true;
            }
            catch (Exception ex)
            {
                error = ex;
            }
            if (this.DownloadCompleted != null)
            {
                this.DownloadCompleted(this, new DownloadCompletedEventArgs(this.isdone, error));
            }
        }
    }

    public class DownloadCompletedEventArgs : EventArgs
    {
        public DownloadCompletedEventArgs(bool isSuccess, Exception error)
        {
            this.IsSuccess = isSuccess;
            this.Error = error;
        }

        public bool IsSuccess { get; private set; }

        /// <summary>
        /// Why the download failed; null on success.
        /// </summary>
        public Exception Error { get; private set; }
    }

    public class DownloadProgressEventArgs : EventArgs
    {
        public DownloadProgressEventArgs(long bytesReceived, long totalBytes)
        {
            this.BytesReceived = bytesReceived;
            this.TotalBytes = totalBytes;
        }

        public long BytesReceived { get; private set; }

        /// <summary>
        /// The whole file's length, or -1 when the server does not tell it.
        /// </summary>
        public long TotalBytes { get; private set; }
    }
}

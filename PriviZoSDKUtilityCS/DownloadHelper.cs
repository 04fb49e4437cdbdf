/*
 * Keeps the settings for one download, such as buffer size, timeout, save path and range support,
 * and declares progress and completion events that callers can subscribe to.
 */
namespace PriviZo.SDK.Utility
{
    using System;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Windows.Forms;

    public sealed partial class DownloadHelper
    {
        private bool m_acceptranges = false;
        /// <summary>
        /// Defaults to 0x400, which is 1024.
        /// </summary>
        private int m_buffer = 0x400;
        private string m_savepath = string.Empty;
        private int m_timeout = 30;
        private string m_url = string.Empty;
        private bool isdone = false;
        private string suffix = ".nd";

        public DownloadHelper()
        {
        }

        public event EventHandler<DownloadCompletedEventArgs> DownloadCompleted;

        public event EventHandler<DownloadProgressEventArgs> DownloadProgress;

        public void Download(string url, string savePath, bool isAcceptRanges)
        {
            // Passes 30 as the timeout, the same value m_timeout starts with.
            this.Download(url, savePath, isAcceptRanges, 30);
        }
    }
}

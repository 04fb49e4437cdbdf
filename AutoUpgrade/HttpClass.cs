namespace AutoUpdater2
{
    using System;
    using System.IO;
    using System.Net;

    internal class HttpClass
    {
        /// <summary>
        /// Saves the URL's content to a new file in the temp folder and returns its path, or ""
        /// when the download fails.
        /// </summary>
        public string DownLoadFile(string url)
        {
            string path = Path.GetTempFileName();
            if (this.DownLoadFile(url, path))
            {
                return path;
            }
            File.Delete(path);
            return "";
        }

        public bool DownLoadFile(string url, string path)
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    client.DownloadFile(url, path);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}

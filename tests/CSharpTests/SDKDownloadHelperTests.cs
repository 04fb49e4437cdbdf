/*
 * Exercises a download helper against a local HTTP server that serves 5000 seeded random bytes at
 * /file.bin. The constructor fills the content, creates a temp folder, starts the listener on a
 * free port and runs Serve on a background thread. Serve stores each request's Range header in
 * lastRange so a test can check the resume offset after Download returns. Dispose closes the
 * listener, which ends the serving loop, then deletes the temp folder.
 */
using System;
using System.IO;
using System.Net;
using System.Threading;
using PriviZo.SDK.Utility;
using Xunit;

namespace CSharpTests
{
    /// <summary>
    /// DownloadHelper (004) against an HttpListener on 127.0.0.1 that serves one file and honours Range.
    /// </summary>
    public class SDKDownloadHelperTests : IDisposable
    {
        private readonly byte[] content = new byte[5000];
        private readonly HttpListener listener = new HttpListener();
        private readonly string folder = Path.Combine(Path.GetTempPath(), "sdkdl" + Guid.NewGuid().ToString("N"));
        private readonly string baseUrl;
        /// <summary>
        /// Written by the server thread and read by a test only after Download has returned.
        /// </summary>
        private string lastRange;

        public SDKDownloadHelperTests()
        {
            // A fixed seed gives the same bytes on every run.
            new Random(1).NextBytes(content);
            Directory.CreateDirectory(folder);
            baseUrl = "http://127.0.0.1:" + P2PDownloadTests.FreePort() + "/";
            listener.Prefixes.Add(baseUrl);
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            // Closing the listener in Dispose makes GetContext throw, and the empty catch turns
            // that into a quiet end of the thread.
            try
            {
                while (true)
                {
                    HttpListenerContext context = listener.GetContext();
                    HttpListenerResponse response = context.Response;
                    // Any other path gets a 404, which is what FailedDownloadCompletesWithError
                    // relies on.
                    if (context.Request.Url.AbsolutePath != "/file.bin")
                    {
                        response.StatusCode = 404;
                        response.Close();
                        continue;
                    }
                    lastRange = context.Request.Headers["Range"];
                    int start = 0;
                    if (lastRange != null)
                    {
                        // Only the open-ended form is parsed: "bytes=1200-" loses its prefix and
                        // trailing dash, giving start 1200.
                        start = int.Parse(lastRange.Substring("bytes=".Length).TrimEnd('-'));
                        response.StatusCode = 206;
                        response.AddHeader("Content-Range", "bytes " + start + "-" + (content.Length - 1) + "/" + content.Length);
                    }
                    // With start 1200 this sends the last 3800 of the 5000 bytes.
                    response.ContentLength64 = content.Length - start;
                    response.OutputStream.Write(content, start, content.Length - start);
                    response.Close();
                }
            }
            catch (Exception)
            {
            }
        }

        public void Dispose()
        {
            listener.Close();
            Directory.Delete(folder, true);
        }

        [Fact]
        public void DownloadReportsProgressAndCompletion()
        {
            string savePath = Path.Combine(folder, "file.bin");
            DownloadHelper helper = new DownloadHelper();
            long lastReceived = 0, total = 0;
            int completions = 0;
            DownloadCompletedEventArgs completed = null;
            helper.DownloadProgress += (s, e) => { lastReceived = e.BytesReceived; total = e.TotalBytes; };
            helper.DownloadCompleted += (s, e) => { completions++; completed = e; };

            helper.Download(baseUrl + "file.bin", savePath, false);

            Assert.Equal(1, completions);
            Assert.True(completed.IsSuccess);
            Assert.Null(completed.Error);
            Assert.Equal(content.Length, lastReceived);
            Assert.Equal(content.Length, total);
            Assert.Equal(content, File.ReadAllBytes(savePath));
            // After a successful download, no partial file may remain beside the saved one.
            Assert.False(File.Exists(savePath + ".nd"));
        }

        [Fact]
        public void DownloadResumesPartialFile()
        {
            string savePath = Path.Combine(folder, "file.bin");
            byte[] part = new byte[1200];
            Array.Copy(content, part, part.Length);
            // The first 1200 bytes are written as a ".nd" partial file, so the helper should
            // request only the rest.
            File.WriteAllBytes(savePath + ".nd", part);
            DownloadHelper helper = new DownloadHelper();
            long firstReceived = -1;
            helper.DownloadProgress += (s, e) => { if (firstReceived < 0) firstReceived = e.BytesReceived; };

            helper.Download(baseUrl + "file.bin", savePath, true, 10);

            Assert.Equal("bytes=1200-", lastRange);
            // The first progress report already counts the bytes that were on disk before the
            // request.
            Assert.True(firstReceived > 1200);
            Assert.Equal(content, File.ReadAllBytes(savePath));
        }

        [Fact]
        public void FailedDownloadCompletesWithError()
        {
            string savePath = Path.Combine(folder, "missing.bin");
            DownloadHelper helper = new DownloadHelper();
            DownloadCompletedEventArgs completed = null;
            helper.DownloadCompleted += (s, e) => completed = e;

            helper.Download(baseUrl + "missing.bin", savePath, false, 10);

            Assert.False(completed.IsSuccess);
            Assert.IsType<WebException>(completed.Error);
            // A 404 must leave nothing at the save path.
            Assert.False(File.Exists(savePath));
        }
    }
}

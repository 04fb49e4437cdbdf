/*
 * An HttpListener server on a free loopback port gives each test predictable bodies, a 404, and
 * responses held open until the test releases Gate. The tests drive the P2PDownload library
 * through synchronous and asynchronous downloads, the three-slot limit and priority queue,
 * failures, Stop, Delete, DisposeP2p and re-InitP2p, the seeding timer and the logger. Start
 * installs a WinForms synchronization context on the test thread, and Pump runs DoEvents so
 * completions posted back to that thread are handled. RequestCount reads the server's request log
 * to see which downloads actually began.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using P2PDownload;
using Xunit;

namespace CSharpTests {
    /// <summary>
    /// Serves downloads from 127.0.0.1: /missing answers 404, /hold/... sends part of its body and
    /// waits for Gate before the rest, any other path sends "file " + path.
    /// </summary>
    public sealed class P2PDownloadServer : IDisposable {
        private readonly HttpListener _listener = new HttpListener();
        /// <summary>
        /// Every requested path in arrival order. Serve runs on pool threads, so all reads and
        /// writes lock the list.
        /// </summary>
        public readonly List<string> Requests = new List<string>();
        /// <summary>
        /// Starts with no permits, so each /hold/ response blocks until the test releases one.
        /// </summary>
        public readonly SemaphoreSlim Gate = new SemaphoreSlim(0);
        public readonly string Url;

        public P2PDownloadServer() {
            Url = "http://127.0.0.1:" + P2PDownloadTests.FreePort() + "/";
            _listener.Prefixes.Add(Url);
            _listener.Start();
            // Accepts on a background thread and serves each request on the pool, so a held
            // response does not block the others. GetContext throws once Dispose closes the
            // listener, and the empty catch ends the loop.
            new Thread(() => {
                try {
                    while (true) {
                        HttpListenerContext ctx = _listener.GetContext();
                        ThreadPool.QueueUserWorkItem(_ => Serve(ctx));
                    }
                }
                catch { }
            }) { IsBackground = true }.Start();
        }

        private void Serve(HttpListenerContext ctx) {
            string path = ctx.Request.Url.AbsolutePath;
            lock (Requests) Requests.Add(path);
            try {
                if (path == "/missing") {
                    ctx.Response.StatusCode = 404;
                    ctx.Response.Close();
                    return;
                }
                // For "/sync" the body is "file /sync", 10 bytes, which is the FileSize the
                // download test expects.
                byte[] body = Encoding.ASCII.GetBytes("file " + path);
                // Setting the length up front tells the client the full size even while the body
                // is held.
                ctx.Response.ContentLength64 = body.Length;
                if (path.StartsWith("/hold/")) {
                    // Sends the first 4 bytes and flushes, so the client is mid-download, then
                    // waits up to 30 s for a permit before sending the rest.
                    ctx.Response.OutputStream.Write(body, 0, 4);
                    ctx.Response.OutputStream.Flush();
                    Gate.Wait(30000);
                    ctx.Response.OutputStream.Write(body, 4, body.Length - 4);
                }
                else ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
            catch { }
        }

        public void Dispose() {
            // Releasing 100 permits frees every held response before the listener closes, so pool
            // threads do not sit out the 30 s wait.
            Gate.Release(100);
            _listener.Close();
        }
    }

    public class P2PDownloadTests : IDisposable {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "P2PDownloadTests_" + Guid.NewGuid().ToString("N"));
        private readonly P2PDownloadServer _server = new P2PDownloadServer();
        /// <summary>
        /// Set by Start or a test, so Dispose can shut the instance down even when an assert fails.
        /// </summary>
        private global::P2PDownload.P2PDownload _p2p;

        public P2PDownloadTests() {
            Directory.CreateDirectory(_dir);
        }

        public void Dispose() {
            if (_p2p != null) _p2p.DisposeP2p();
            _server.Dispose();
            // Best effort, because files may still be held when the test ends.
            try { Directory.Delete(_dir, true); } catch { }
        }

        public static int FreePort() {
            // Port 0 lets the OS choose. The listener is stopped before returning, so the caller
            // can bind the port.
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        /// <summary>A WinForms caller: completions come back to this thread as it pumps messages.</summary>
        private global::P2PDownload.P2PDownload Start(int seedTimes) {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            _p2p = new global::P2PDownload.P2PDownload(Path.Combine(_dir, "P2PSeed"), "download.example");
            // The arguments are the message window's name, the listen port and the number of
            // seconds to seed.
            Assert.True(_p2p.InitP2p("P2PDownloadMsg", FreePort(), seedTimes));
            return _p2p;
        }

        /// <summary>
        /// Each round runs DoEvents so posted completions are handled. until() is checked once more
        /// after the deadline so a late success still counts, and Pump(() =&gt; false, ms) serves
        /// as a plain pumped wait.
        /// </summary>
        private static bool Pump(Func<bool> until, int ms = 15000) {
            DateTime end = DateTime.Now.AddMilliseconds(ms);
            while (!until() && DateTime.Now < end) {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return until();
        }

        private P2pTaskInfo Task(string path, List<DownloadProgressEventArgs> events) {
            // Slashes become underscores, so "hold/0" is saved as "hold_0.bin" in the test folder.
            P2pTaskInfo info = new P2pTaskInfo(_server.Url + path, Path.Combine(_dir, path.Replace('/', '_') + ".bin"));
            if (events != null) info.OnDownloadProgress += (s, e) => events.Add(e);
            return info;
        }

        private int RequestCount(string path) {
            // A null path counts every request.
            lock (_server.Requests) return _server.Requests.Count(r => path == null || r == path);
        }

        [Fact]
        public void InitP2pSkipsAListeningPortAndOpensTheMessageWindow() {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            TcpListener taken = null;
            int port = 0;
            // Looks for a port it can occupy while port + 2 is free; ports above 60000 are
            // skipped.
            while (taken == null) {
                port = FreePort();
                if (port > 60000) continue;
                taken = new TcpListener(IPAddress.Loopback, port);
                taken.Start();
                if (TcpHelper.CheckTcpInfo(port + 2, TcpHelper.MIB_TCP_STATE_LISTEN)) { taken.Stop(); taken = null; }
            }
            try {
                Assert.True(TcpHelper.CheckTcpInfo(port, TcpHelper.MIB_TCP_STATE_LISTEN));
                _p2p = new global::P2PDownload.P2PDownload(Path.Combine(_dir, "P2PSeed"), "download.example");
                // The port handed in is already listening, and after InitP2p the assert finds the
                // library listening on port + 2.
                Assert.True(_p2p.InitP2p("P2PDownloadInitMsg", port));
                Assert.True(TcpHelper.CheckTcpInfo(port + 2, TcpHelper.MIB_TCP_STATE_LISTEN));
                Assert.Contains(Application.OpenForms.Cast<Form>(), f => f.Name == "P2PDownloadInitMsg");
                // A second InitP2p with no arguments still reports success.
                Assert.True(_p2p.InitP2p());
                _p2p.DisposeP2p();
                _p2p = null;
                // DisposeP2p stops the listener again.
                Assert.False(TcpHelper.CheckTcpInfo(port + 2, TcpHelper.MIB_TCP_STATE_LISTEN));
            }
            finally {
                taken.Stop();
            }
        }

        [Fact]
        public void DownFileDownloadsSyncAndAsyncAndReportsCompletion() {
            var p2p = Start(0);
            var events = new List<DownloadProgressEventArgs>();
            P2pTaskInfo sync = Task("sync", events);
            // With false the call returns only after the download has ended, so state and file are
            // checked at once, and exactly one progress event (100 %) was raised.
            int id = p2p.DownFile(sync, false);
            Assert.True(id > 0);
            Assert.Equal(DownloaderState.Finished, sync.State);
            Assert.Equal("file /sync", File.ReadAllText(sync.SavePath));
            DownloadProgressEventArgs done = Assert.Single(events);
            Assert.Equal(100, done.Per);
            Assert.Equal(10, done.FileSize);
            p2p.DownFile(sync, false); // again, onto the file it left: the old one goes, the new one stays
            // Pump returns false: within 1 s the file never disappears.
            Assert.False(Pump(() => !File.Exists(sync.SavePath), 1000));

            P2pTaskInfo async = Task("async", null);
            int asyncId = p2p.DownFile(async);
            Assert.NotEqual(id, asyncId);
            // An asynchronous download gets its own id and is stored in P2pList under it.
            Assert.Same(async, p2p.P2pList[asyncId]);
            Assert.True(Pump(() => async.State == DownloaderState.Finished));
            Assert.Equal("file /async", File.ReadAllText(async.SavePath));

            // A finished file of 2 GB, with logging on: its completion is still handled.
            P2pTaskInfo big = Task("big", null);
            Logger.IsLog = true;
            try {
                p2p.DownFile(big);
                Assert.True(SpinWait.SpinUntil(() => File.Exists(big.SavePath), 15000));
                // SpinUntil does not pump messages, so the file is enlarged to 1L << 31 =
                // 2,147,483,648 bytes (one past int.MaxValue). That happens before the Pump below
                // lets the completion be handled.
                using (FileStream f = File.OpenWrite(big.SavePath)) f.SetLength(1L << 31);
                Assert.True(Pump(() => big.State == DownloaderState.Finished));
            }
            finally { Logger.IsLog = false; }
        }

        [Fact]
        public void DownFileRunsThreeAtOnceAndStartsQueuedTasksByPriority() {
            var p2p = Start(0);
            // Three held downloads occupy every running slot; the Pump waits until all three
            // requests have reached the server.
            var held = Enumerable.Range(0, 3).Select(i => Task("hold/" + i, null)).ToList();
            foreach (var info in held) p2p.DownFile(info);
            Assert.True(Pump(() => RequestCount(null) == 3));
            var queued = new List<DownloadProgressEventArgs>();
            P2pTaskInfo low = Task("low", queued), high = Task("high", queued);
            low.Priority = Priority.Low;
            high.Priority = Priority.High;
            p2p.DownFile(low);
            p2p.DownFile(high);
            // Both added tasks wait in the queue, yet each has already raised one progress event.
            Assert.Equal(DownloaderState.NeedToPrepare, low.State);
            Assert.Equal(DownloaderState.NeedToPrepare, high.State);
            Assert.Equal(2, queued.Count);
            P2pTaskInfo gone = Task("gone", null);
            int goneId = p2p.DownFile(gone);
            // A queued task deleted before it starts leaves P2pList and, as the end of the test
            // checks, is never requested.
            Assert.True(p2p.Delete(goneId));
            Assert.False(p2p.P2pList.ContainsKey(goneId));
            // A half-second pumped wait shows that nothing else started: still three requests.
            Pump(() => false, 500);
            Assert.Equal(3, RequestCount(null));

            // One permit finishes one held download. The freed slot goes to "high" although it was
            // added after "low", and "low" follows, giving the order asserted below.
            _server.Gate.Release(1);
            Assert.True(Pump(() => low.State == DownloaderState.Finished));
            lock (_server.Requests) Assert.Equal(new[] { "/high", "/low" }, _server.Requests.Skip(3));
            _server.Gate.Release(2);
            Assert.True(Pump(() => held.All(i => i.State == DownloaderState.Finished)));
            Assert.Equal(0, RequestCount("/gone"));
        }

        [Fact]
        public void AFailedDownloadEndsWithItsErrorMessage() {
            var p2p = Start(0);
            var events = new List<DownloadProgressEventArgs>();
            P2pTaskInfo info = Task("missing", events);
            p2p.DownFile(info, false);
            Assert.Equal(DownloaderState.EndedWithError, info.State);
            // A 404 ends the task with this message and one progress event, and no file is left.
            Assert.Equal("连接服务器失败", Assert.Single(events).ErrorMessage);
            Assert.False(File.Exists(info.SavePath));
        }

        [Fact]
        public void StopDeleteAndDisposeP2pEndDownloads() {
            var p2p = Start(0);
            P2pTaskInfo info = Task("hold/stop", null), other = Task("hold/dispose", null);
            int id = p2p.DownFile(info);
            Assert.True(Pump(() => RequestCount("/hold/stop") == 1));
            // A running download pauses. An id not in the list returns false.
            Assert.True(p2p.Stop(id));
            Assert.Equal(DownloaderState.Paused, info.State);
            Assert.False(p2p.Stop(id + 100));

            p2p.DownFile(other);
            p2p.DownFile(Task("hold/a", null));
            p2p.DownFile(Task("hold/b", null));
            P2pTaskInfo queued = Task("queued", null);
            p2p.DownFile(queued);
            // other, hold/a and hold/b fill the three slots and queued waits; the fourth request
            // counted is hold/stop's from before.
            Assert.True(Pump(() => RequestCount(null) == 4));
            p2p.DisposeP2p();
            // DisposeP2p pauses what was running, leaves the queued task unstarted and removes the
            // partial files.
            Assert.Equal(DownloaderState.Paused, other.State);
            Assert.Equal(DownloaderState.NeedToPrepare, queued.State);
            Assert.False(File.Exists(info.SavePath) || File.Exists(other.SavePath));

            Assert.True(p2p.InitP2p());
            Assert.Contains(Application.OpenForms.Cast<Form>(), f => f is DownloadMsg); // a new message window
            // These permits let the resumed /hold/ requests pass straight through.
            _server.Gate.Release(100);
            // Passing the id resumes the paused task and returns the same id.
            Assert.Equal(id, p2p.DownFile(id));
            Assert.True(Pump(() => info.State == DownloaderState.Finished));
            Assert.True(Pump(() => queued.State == DownloaderState.Finished)); // the queue goes on after InitP2p
            Assert.True(File.Exists(info.SavePath));
            Assert.True(p2p.Delete(id));
            // Deleting a finished task also deletes its saved file.
            Assert.True(Pump(() => !File.Exists(info.SavePath)));
            Assert.False(p2p.Delete(id + 100));
        }

        [Fact]
        public void TheSeedingTimerReleasesASeedAfterMaxSeedTicks() {
            var p2p = Start(5); // five seconds of seeding: one tick of the seeding timer
            P2pTaskInfo info = Task("seed", null);
            p2p.DownFile(info, false);
            // Reflection reads the private map from each seeding task to its tick count; the task
            // is in it right after a synchronous download.
            var seeds = (Dictionary<P2pTaskInfo, int>)typeof(global::P2PDownload.P2PDownload)
                .GetField("_p2pSeeds", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(p2p);
            Assert.True(seeds.ContainsKey(info));
            // Pumped for up to 12 s, long enough for the timer to drop the seed.
            Assert.True(Pump(() => seeds.Count == 0, 12000));
        }

        [Fact]
        public void LoggerWritesItsFilesOnlyWhenAP2pLogsFolderIsBesideTheApplication() {
            // Runs once with a P2pLogs folder beside the application and once without.
            foreach (bool withFolder in new[] { true, false }) {
                string app = Path.Combine(_dir, "app" + withFolder);
                Directory.CreateDirectory(app);
                if (withFolder) Directory.CreateDirectory(Path.Combine(app, "P2pLogs"));
                // Both assemblies are copied so the new AppDomain, whose ApplicationBase is this
                // folder, loads Logger from there and looks for P2pLogs beside it.
                foreach (Assembly a in new[] { typeof(Logger).Assembly, GetType().Assembly })
                    File.Copy(a.Location, Path.Combine(app, Path.GetFileName(a.Location)));
                AppDomain domain = AppDomain.CreateDomain("P2PDownloadApp", null, new AppDomainSetup { ApplicationBase = app });
                // WriteLog is static so DoCallBack can run it in the other domain. Unloading
                // releases the loaded assemblies and any log file.
                try { domain.DoCallBack(WriteLog); }
                finally { AppDomain.Unload(domain); }
                string log = Path.Combine(app, "P2pLogs", DateTime.Now.ToString("p2p_yyyy_MM_dd") + ".log");
                Assert.Equal(withFolder, File.Exists(log) && File.ReadAllText(log).Contains("P2PDownload log test"));
                // Without the folder, Logger neither writes nor creates it.
                Assert.Equal(withFolder, Directory.Exists(Path.Combine(app, "P2pLogs")));
            }
        }

        private static void WriteLog() {
            Logger.Instance.Log("P2PDownload log test", true);
        }
    }
}

/*
 * Each test gets a fresh temp root holding "app" (the program folder), "new" (what gets
 * published), a private TEMP folder and sometimes "opt". The constructor redirects Mono's main
 * arguments and TEMP into that root, and Dispose restores both, kills the web server and deletes
 * the root. A test writes files, calls Publish, then drives the updater through Check, Download
 * and Install in that order. Each step's file list, packages and settings feed the next. Step
 * turns every asynchronous updater step into a blocking call that returns the events it raised.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Threading;
using System.Windows.Forms;
using AutoUpdater2;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

namespace CSharpTests {
    /// <summary>
    /// The updater's jobs (AutoUpgrade) through Updater as MainForm drives it, against a site
    /// that the stand-in publisher (stubs/updateserver) builds and python3's http.server serves on
    /// 127.0.0.1. The program folder is a temp folder: Mono takes Application.ExecutablePath, and
    /// so FolderUtility.AppFolder, from the first command-line argument, which the test points at
    /// an AutoUpgrade.exe in that folder.
    /// </summary>
    public sealed class AutoUpgradeTests : IDisposable {
        /// <summary>
        /// "__Internal" resolves the entry point inside the Mono runtime that hosts the process, so
        /// these tests only run under Mono. The call replaces what Environment.GetCommandLineArgs
        /// returns from then on.
        /// </summary>
        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        /// <summary>
        /// Captured before the constructor swaps the main arguments, so Dispose can give the runner
        /// back its own.
        /// </summary>
        private readonly string[] _args = Environment.GetCommandLineArgs();
        /// <summary>
        /// The runner's TEMP, put back in Dispose. If it was unset this is null, and
        /// SetEnvironmentVariable with null removes the variable again.
        /// </summary>
        private readonly string _temp = Environment.GetEnvironmentVariable("TEMP");
        /// <summary>
        /// The GUID suffix keeps concurrent or leftover runs apart. Everything a test writes lives
        /// under this root, so one recursive delete clears it.
        /// </summary>
        private readonly string _root = Path.Combine(Path.GetTempPath(), "AutoUpgradeTests" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Each path ends in "/" so tests build file paths by plain concatenation, e.g. _app +
        /// "old.txt".
        /// </summary>
        private readonly string _app, _new, _opt;
        /// <summary>
        /// AssertHistoryClosed only considers temp files written at or after this UTC moment.
        /// </summary>
        private readonly DateTime _started = DateTime.UtcNow;
        /// <summary>
        /// The http.server process started by Publish; it stays null in tests that never publish.
        /// </summary>
        private Process _server;

        public AutoUpgradeTests() {
            _app = Directory.CreateDirectory(Path.Combine(_root, "app")).FullName + "/";
            _new = Directory.CreateDirectory(Path.Combine(_root, "new")).FullName + "/";
            // Not created here, because Publish adds --opt only when a test has written something
            // into this folder.
            _opt = Path.Combine(_root, "opt") + "/";
            // Must come before FolderUtility.CheckFolder, which resolves the program folder from
            // this first argument, so AppFolder, ConfigInifile and UpdateFileList all land under
            // _app.
            mono_runtime_set_main_args(1, new[] { _app + "AutoUpgrade.exe" });
            // Points TEMP at a folder inside the root, so what the updater writes there goes away
            // with the root.
            Environment.SetEnvironmentVariable("TEMP", Directory.CreateDirectory(Path.Combine(_root, "temp")).FullName);
            FolderUtility.CheckFolder();
        }

        public void Dispose() {
            // The server is killed and waited on first, so its handles on the site folder are gone
            // before the root is deleted.
            if (_server != null) { _server.Kill(); _server.WaitForExit(); }
            mono_runtime_set_main_args(_args.Length, _args);
            Environment.SetEnvironmentVariable("TEMP", _temp);
            Directory.Delete(_root, true);
        }

        private static void Write(string path, string text) {
            // Creates missing parent folders, so a path like "Dlls/added.dll" can be written
            // directly.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
        }

        /// <summary>Publishes the folder "new" (and "opt", if there is one, as optional files) as a site, serves it and points Settings.ini at it.</summary>
        private void Publish() {
            // Climbs from the test assembly's folder until an ancestor holds the publish.py
            // script.
            string dir = typeof(AutoUpgradeTests).Assembly.Location, script;
            while (!File.Exists(script = Path.Combine(dir, "stubs/updateserver/publish.py"))) dir = Path.GetDirectoryName(dir);
            int port = P2PDownloadTests.FreePort();
            string site = Path.Combine(_root, "site"), url = "http://127.0.0.1:" + port + "/";
            // Runs the publisher to completion before serving, so the site is fully built. It
            // passes the source folder, the site folder, the site's URL, the release-notes text
            // and, when "opt" exists, the optional files.
            Process.Start(new ProcessStartInfo("python3", string.Format("\"{0}\" \"{1}\" \"{2}\" {3} --history \"修复若干问题\"{4}", script, _new, site, url, Directory.Exists(_opt) ? " --opt \"" + _opt + "\"" : "")) { UseShellExecute = false }).WaitForExit();
            // Binds to loopback only. The process is kept in _server so Dispose can kill it.
            _server = Process.Start(new ProcessStartInfo("python3", string.Format("-m http.server {0} --bind 127.0.0.1 --directory \"{1}\"", port, site)) { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
            // Polls up to 100 times, 100 ms apart (about 10 s), until a TCP connect succeeds. If
            // it never succeeds the loop simply ends, and the updater's check fails later.
            for (int i = 0; i < 100; i++) {
                try { new TcpClient("127.0.0.1", port).Close(); break; }
                catch (SocketException) { Thread.Sleep(100); }
            }
            // The check reads the [Upgrade] URL key from the settings file, so this aims it at
            // update.ini at the site root.
            IniClass.SetIniSectionKey("Upgrade", "URL", url + "update.ini", FolderUtility.ConfigInifile);
        }

        /// <summary>Starts one step of the updater and collects its events until it ends or fails.</summary>
        private static List<UpdateEventArgs> Step(Updater updater, Action start, EVENT_TYPE end) {
            // Assigning UpdateEvent replaces any earlier handler, so events of a previous step
            // cannot land in this list. The lock guards against events arriving on the updater's
            // own threads.
            List<UpdateEventArgs> events = new List<UpdateEventArgs>();
            ManualResetEvent done = new ManualResetEvent(false);
            updater.UpdateEvent = (s, a) => {
                lock (events) events.Add(a);
                // ERROR and SELF_UPGRADE also end the wait, so failing or self-replacing steps
                // return at once instead of running into the 60 s limit below.
                if (a.Type == end || a.Type == EVENT_TYPE.ERROR || a.Type == EVENT_TYPE.SELF_UPGRADE) done.Set();
            };
            start();
            Assert.True(done.WaitOne(60000), "the updater's step did not end");
            return events;
        }

        /// <summary>Asserts that no release notes downloaded since the test began are still held open.</summary>
        private void AssertHistoryClosed() {
            // Only temp files written since the test began whose text is exactly the published
            // release notes are checked. An open with FileShare.None throws while another handle
            // still holds the file, and that exception fails the test.
            foreach (string f in Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp"))
                if (File.GetLastWriteTimeUtc(f) >= _started && File.ReadAllText(f) == "修复若干问题")
                    new FileStream(f, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose();
        }

        /// <summary>Gives a downloaded package the content, and the file list its ZipHash.</summary>
        private void Repack(string section, string zip, byte[] content) {
            // The package is replaced and its Base64 MD5 is stored as ZipHash in that file's
            // section of the file list. The install's hash check therefore passes, and any failure
            // comes from the package itself.
            File.WriteAllBytes(_app + "Updater/" + zip, content);
            using (MD5 md5 = MD5.Create())
                IniClass.SetIniSectionKey(section, "ZipHash", Convert.ToBase64String(md5.ComputeHash(content)), FolderUtility.UpdateFileList);
        }

        /// <summary>
        /// Each helper pairs one updater call with the event that marks its successful end.
        /// </summary>
        private static List<UpdateEventArgs> Check(Updater u) { return Step(u, u.CheckUpdate, EVENT_TYPE.CHECK_FINISHED); }
        private static List<UpdateEventArgs> Download(Updater u) { return Step(u, u.PrepareUpdate, EVENT_TYPE.DOWNLOAD_FINISHED); }
        private static List<UpdateEventArgs> Install(Updater u) { return Step(u, u.DoUpdate, EVENT_TYPE.UPGRADE_FINISHED); }

        /// <summary>Installed: same.txt (unchanged) and old.txt; published: those, old.txt changed, and Dlls\added.dll.</summary>
        private Updater CheckedUpdate() {
            // same.txt is identical on both sides, so only the changed old.txt and the new
            // Dlls/added.dll should be found.
            Write(_app + "same.txt", "same");
            Write(_app + "old.txt", "old");
            Write(_new + "same.txt", "same");
            Write(_new + "old.txt", "new");
            Write(_new + "Dlls/added.dll", "added");
            Publish();
            Updater updater = new Updater();
            // Asserting the last event here makes a failing check fail inside the helper, before
            // any test reads counts.
            Assert.Equal(EVENT_TYPE.CHECK_FINISHED, Check(updater).Last().Type);
            return updater;
        }

        [Fact]
        public void AutoUpgradeCheckFindsTheChangedFiles() {
            Updater updater = CheckedUpdate();
            // Two files must be installed (old.txt and added.dll); same.txt is left out because
            // its hash matches.
            Assert.Equal(2, updater.MustCount);
            Assert.Equal(0, updater.OptionalCount);
            Assert.Equal("1.0.0.0", updater.NewVer);
            Assert.Equal("修复若干问题", updater.History);
            // The check reads the release notes from a temp file, and that file must not still be
            // open afterwards.
            AssertHistoryClosed();
        }

        [Fact]
        public void AutoUpgradeCheckFindsNothingWhenTheHashesMatch() {
            Write(_app + "same.txt", "same");
            Write(_new + "same.txt", "same");
            Publish();
            Updater updater = new Updater();
            Assert.Equal(EVENT_TYPE.CHECK_FINISHED, Check(updater).Last().Type);
            // Nothing differs, so neither the required nor the optional count is above zero.
            Assert.Equal(0, updater.MustCount + updater.OptionalCount);
        }

        [Fact]
        public void AutoUpgradeCheckSkipsASiteOlderThanTheLastUpgrade() {
            // The main program (here the updater itself, file version 1.0.0.0) has the site's version.
            Write(_app + "Settings.ini", "[Upgrade]\r\nMainApp=" + typeof(Updater).Assembly.Location + "\r\nLastUpgrade=99991231235959\r\n");
            // old.txt does differ, yet MustCount stays 0 because the site is not newer than
            // LastUpgrade.
            Write(_app + "old.txt", "old");
            Write(_new + "old.txt", "new");
            Publish();
            Updater updater = new Updater();
            Assert.Equal(EVENT_TYPE.CHECK_FINISHED, Check(updater).Last().Type);
            Assert.Equal(0, updater.MustCount);
        }

        [Fact]
        public void AutoUpgradeCheckOfAnUnreachableServerIsAnError() {
            // FreePort releases the port, so nothing listens there and the connection is refused.
            IniClass.SetIniSectionKey("Upgrade", "URL", "http://127.0.0.1:" + P2PDownloadTests.FreePort() + "/update.ini", FolderUtility.ConfigInifile);
            UpdateEventArgs last = Check(new Updater()).Last();
            Assert.Equal(EVENT_TYPE.ERROR, last.Type);
            Assert.Equal("无法联系升级服务器", last.ToString());
        }

        [Fact]
        public void AutoUpgradeCheckRunWithAnEmptyUrlQuitsByItself() {
            // "AutoUpgrade.exe check" in a copy of its folder: the check fails at once and the hidden window closes.
            foreach (string file in Directory.GetFiles(Path.GetDirectoryName(typeof(Updater).Assembly.Location)))
                File.Copy(file, _app + Path.GetFileName(file));
            Write(_app + "Settings.ini", "[Upgrade]\r\nURL=\r\n");
            // A separate mono process is used because the test needs the whole program to start
            // and exit; an exit code of 0 means it quit on its own.
            using (Process run = Process.Start(new ProcessStartInfo("mono", "\"" + _app + "AutoUpgrade.exe\" check") { UseShellExecute = false })) {
                Assert.True(run.WaitForExit(60000), "the updater did not quit");
                Assert.Equal(0, run.ExitCode);
            }
        }

        [Fact]
        public void AutoUpgradeCancelWithTheOptionalFilesUntickedQuits() {
            // Only optional files are found; the user leaves them unticked and cancels.
            Write(_app + "old.txt", "old");
            // The file exists only in "opt", so the check finds one optional file and no required
            // ones.
            Write(_opt + "old.txt", "new");
            Publish();
            MainForm form = new MainForm();
            Control cancel = form.Controls.Find("btnCancel", true)[0], tip = form.Controls.Find("lblTip", true)[0];
            string found = null;
            bool closed = false;
            int ticks = 0;
            // This WinForms timer ticks on the UI thread during Application.Run and waits until
            // btnCancel is enabled, meaning the check is done. After 600 ticks × 100 ms (60 s) it
            // ends the message loop, found stays null and the asserts fail.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) => {
                if (++ticks > 600) Application.ExitThread();
                if (!cancel.Enabled) return;
                timer.Stop();
                found = tip.Text;
                // OnClick is protected, so it is raised through reflection, as a real click would
                // raise it.
                typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(cancel, new object[] { EventArgs.Empty });
                // Read immediately after the click: with nothing ticked, cancelling must already
                // have disposed the form.
                closed = form.IsDisposed;
            };
            timer.Start();
            Application.Run(form);
            Assert.StartsWith("发现助手新版本", found);
            Assert.True(closed, "the updater went on to the tray instead of quitting");
            // No file list is left behind, because nothing was chosen for download.
            Assert.False(File.Exists(FolderUtility.UpdateFileList));
            AssertHistoryClosed();
        }

        [Fact]
        public void AutoUpgradeDownloadWritesTheFileListAndTheZips() {
            Updater updater = CheckedUpdate();
            List<UpdateEventArgs> events = Download(updater);
            Assert.Equal(EVENT_TYPE.DOWNLOAD_FINISHED, events.Last().Type);
            // The last progress event counts two of two files, matching MustCount from the check.
            UpdateEventArgs progress = events.Last(e => e.Type == EVENT_TYPE.DOWNLOADING_FILE);
            Assert.Equal("正在下载更新文件 2/2", progress.ToString());
            string sections = IniClass.GetIniAllSection(FolderUtility.UpdateFileList);
            // GetIniAllSection returns section names each ending in NUL. TrimEnd drops the final
            // NUL so the split yields no empty entry. The server-version section comes first, and
            // file sections use backslashes while package names flatten folders to "_".
            Assert.Equal(new[] { "_SERVER_VER_", "old.txt", "Dlls\\added.dll" }, sections.TrimEnd('\0').Split('\0'));
            // Path holds the file's folder relative to the program folder.
            Assert.Equal("Dlls", IniClass.GetIniSectionKey("Dlls\\added.dll", "Path", FolderUtility.UpdateFileList));
            Assert.True(File.Exists(_app + "Updater/old.txt.zip"));
            Assert.True(File.Exists(_app + "Updater/Dlls_added.dll.zip"));
        }

        [Fact]
        public void AutoUpgradeInstallUnzipsIntoTheProgramFolderAndWritesLastUpgrade() {
            Write(_app + "Settings.ini", "[Upgrade]\r\nMainApp=main.exe\r\n");
            // The published Settings.ini brings its own URL and MainApp; after the install only
            // the URL may replace the installed values.
            Write(_new + "Settings.ini", "[Upgrade]\r\nURL=http://127.0.0.1/new.ini\r\nMainApp=other.exe\r\n");
            Updater updater = CheckedUpdate();
            Download(updater);
            // Read before installing, because a successful install deletes the file list.
            string lastDate = IniClass.GetIniSectionKey("_SERVER_VER_", "LastDate", FolderUtility.UpdateFileList);
            Assert.Equal(EVENT_TYPE.UPGRADE_FINISHED, Install(updater).Last().Type);
            Assert.Equal("new", File.ReadAllText(_app + "old.txt"));
            Assert.Equal("added", File.ReadAllText(_app + "Dlls/added.dll"));
            Assert.False(File.Exists(FolderUtility.UpdateFileList));
            // LastUpgrade takes the site's LastDate, which is what a later check compares against.
            Assert.Equal(lastDate, IniClass.GetIniSectionKey("Upgrade", "LastUpgrade", FolderUtility.ConfigInifile));
            // Of the new settings only the URL is taken over.
            Assert.Equal("http://127.0.0.1/new.ini", IniClass.GetIniSectionKey("Upgrade", "URL", FolderUtility.ConfigInifile));
            Assert.Equal("main.exe", IniClass.GetIniSectionKey("Upgrade", "MainApp", FolderUtility.ConfigInifile));
        }

        [Fact]
        public void AutoUpgradeInstallPutsAnEntryOfASubfolderThere() {
            Updater updater = CheckedUpdate();
            Download(updater);
            MemoryStream zip = new MemoryStream();
            // Disposing the ZipOutputStream writes the zip's central directory. It also closes the
            // MemoryStream, but ToArray still works on a closed MemoryStream.
            using (ZipOutputStream z = new ZipOutputStream(zip)) {
                z.PutNextEntry(new ZipEntry("Sub/old.txt"));
                z.Write(new byte[] { (byte)'s' }, 0, 1);
            }
            Repack("old.txt", "old.txt.zip", zip.ToArray());
            Assert.Equal(EVENT_TYPE.UPGRADE_FINISHED, Install(updater).Last().Type);
            // The entry lands at its own relative path under the program folder, not at the file
            // its section names.
            Assert.Equal("s", File.ReadAllText(_app + "Sub/old.txt"));
        }

        [Fact]
        public void AutoUpgradeInstallOfABrokenPackageFailsAndKeepsIt() {
            Updater updater = CheckedUpdate();
            Download(updater);
            // Keeps only the first 40 bytes, so the hash matches but unzipping fails partway.
            Repack("old.txt", "old.txt.zip", File.ReadAllBytes(_app + "Updater/old.txt.zip").Take(40).ToArray());
            UpdateEventArgs last = Install(updater).Last();
            Assert.Equal(EVENT_TYPE.ERROR, last.Type);
            Assert.EndsWith("old.txt 写入失败", last.ToString());
            // The package and the file written from it are closed, and the next try gets going.
            new FileStream(_app + "Updater/old.txt.zip", FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose();
            new FileStream(_app + "old.txt", FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose();
            Assert.Equal(EVENT_TYPE.ERROR, Install(updater).Last().Type);
        }

        [Fact]
        public void AutoUpgradeInstallRefusesAReadOnlyHiddenFile() {
            // A dot-named file is hidden on Unix and is also marked read-only here. The install
            // must refuse it and leave its content untouched.
            Write(_app + ".cfg", "old");
            File.SetAttributes(_app + ".cfg", FileAttributes.ReadOnly);
            Write(_new + ".cfg", "new");
            Updater updater = CheckedUpdate();
            Download(updater);
            UpdateEventArgs last = Install(updater).Last();
            Assert.Equal(EVENT_TYPE.ERROR, last.Type);
            Assert.EndsWith(".cfg 不可写入", last.ToString());
            Assert.Equal("old", File.ReadAllText(_app + ".cfg"));
        }

        [Fact]
        public void AutoUpgradeInstallRefusesAPackageWithAWrongZipHash() {
            Updater updater = CheckedUpdate();
            Download(updater);
            // Without Repack the stored ZipHash no longer matches. The install must reject the
            // package, delete it and leave old.txt as it was.
            File.WriteAllText(_app + "Updater/old.txt.zip", "tampered");
            UpdateEventArgs last = Install(updater).Last();
            Assert.Equal(EVENT_TYPE.ERROR, last.Type);
            Assert.Equal("升级文件校验失败！", last.ToString());
            Assert.Equal("old", File.ReadAllText(_app + "old.txt"));
            Assert.False(File.Exists(_app + "Updater/old.txt.zip"));
        }

        [Fact]
        public void AutoUpgradeInstallReplacesTheUpdaterFirst() {
            // The site carries a new updater, which the install replaces first and then stops with
            // SELF_UPGRADE, before any other file.
            Write(_new + "AutoUpgrade.exe", "new updater");
            Write(_app + "AutoUpgrade.exe", "running updater");
            Updater updater = CheckedUpdate();
            Download(updater);
            // The running updater's file stays as it is under it (Mono maps it).
            using (StreamReader running = new StreamReader(_app + "AutoUpgrade.exe")) {
                Assert.Equal(EVENT_TYPE.SELF_UPGRADE, Install(updater).Last().Type);
                Assert.Equal("running updater", running.ReadToEnd());
            }
            Assert.Equal("new updater", File.ReadAllText(_app + "AutoUpgrade.exe"));
            Assert.Equal("old", File.ReadAllText(_app + "old.txt"));
            string sections = IniClass.GetIniAllSection(FolderUtility.UpdateFileList);
            // The updater's own section is removed from the file list, while old.txt's section
            // stays for the next run.
            Assert.DoesNotContain("AutoUpgrade.exe", sections);
            Assert.Contains("old.txt", sections);
            // The same updater then installs the rest.
            Assert.Equal(EVENT_TYPE.UPGRADE_FINISHED, Install(updater).Last().Type);
            Assert.Equal("new", File.ReadAllText(_app + "old.txt"));
        }

        [Fact]
        public void AutoUpgradeIniClassListsAndDeletes() {
            // A standalone ini under the root. SetIniSectionAllKey takes NUL-separated key=value
            // pairs, and the list getters return NUL-terminated names.
            string ini = _root + "/list.ini";
            IniClass.SetIniSectionKey("A", "k1", "v1", ini);
            IniClass.SetIniSectionKey("A", "k2", "v2", ini);
            IniClass.SetIniSectionAllKey("B", "x=1\0y=2\0", ini);
            Assert.Equal(2, IniClass.GetIniSectionCount(ini));
            Assert.Equal("A\0B\0", IniClass.GetIniAllSection(ini));
            Assert.Equal(2, IniClass.GetIniSectionKeyCount("B", ini));
            Assert.Equal("k1\0k2\0", IniClass.GetIniSectionAllKey("A", ini));
            Assert.Equal("2", IniClass.GetIniSectionKey("B", "y", ini));
            // Deleting one key leaves the rest of the section; deleting a section leaves zero keys
            // to count.
            IniClass.DeleteSectionKey("A", "k1", ini);
            Assert.Equal("k2\0", IniClass.GetIniSectionAllKey("A", ini));
            IniClass.DeleteSection("B", ini);
            Assert.Equal("A\0", IniClass.GetIniAllSection(ini));
            Assert.Equal(0, IniClass.GetIniSectionKeyCount("B", ini));
        }
    }
}

/*
 * Starts the updater as a single instance and provides helpers to locate the main application,
 * read a file's version, and find or stop its running processes. Main first takes a named mutex
 * and a lock on a temp file with the same name. If either shows that another copy is running, it
 * displays a notice and exits before any form is created. GetMainApp settles the executable path
 * from a fixed list of names, falling back to the Upgrade/MainApp entry of the config INI read
 * through IniClass. CheckProcess matches running process names against that path's file name.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Threading;
using System.IO;

namespace AutoUpdater2
{
    enum EVENT_TYPE
    {
        CHECKING_UPGRADE,
        CHECK_FINISHED,
        DOWNLOADING_FILE,
        DOWNLOAD_FINISHED,
        UPGRADING,
        UPGRADE_FINISHED,
        ERROR,
        SELF_UPGRADE
    }
    static class Program
    {
        /// <summary>
        /// Both objects stay referenced from static fields for the life of the process, so the
        /// owned mutex and the file lock persist while the updater runs.
        /// </summary>
        private static Mutex _singleton;
        private static FileStream _singletonFile;
        private const string SingletonName = "91pcsuite_2_0_updater";
        /// <summary>
        /// 应用程序的主入口点。
        /// </summary>
        [STAThread]
        static void Main()
        {
            bool ret = true;
            // ret turns false when the mutex name already existed; the file lock below can also
            // clear it.
            _singleton = new Mutex(true, SingletonName, out ret);
            // Under Mono a named mutex is seen only inside its own process; a lock held on a file
            // of the same name in the temp folder shows the first copy to a second one.
            try
            {
                _singletonFile = new FileStream(Path.GetTempPath() + SingletonName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
                // Locking the first byte throws IOException when another process already holds
                // that range.
                _singletonFile.Lock(0, 1);
            }
            catch (IOException)
            {
                ret = false;
            }
            if (!ret)
            {
                System.Windows.Forms.MessageBox.Show("更新程序已经在运行。", "提示", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                System.Windows.Forms.Application.Exit();
                // Ends the process here, so Main never reaches Application.Run.
                System.Environment.Exit(0);
            }
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }

        /// <summary>
        /// Returns the version string from the file's version resource, or an empty string when the
        /// file does not exist.
        /// </summary>
        public static String GetVersion(String file)
        {
            String version = "";
            if (File.Exists(file))
            {
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(file);
                version = versionInfo.FileVersion;
            }
            return version;
        }

        /// <summary>
        /// 获取主应用的路径
        /// </summary>
        public static String GetMainApp()
        {
            String tmp = "";
            String p1 = FolderUtility.AppFolder + "iphone pc suite.exe";
            String p2 = FolderUtility.AppFolder + "panda pc suite.exe";
            String p3 = FolderUtility.AppFolder + "android pc suite.exe";
            String p4 = FolderUtility.AppFolder + "m8 pc suite.exe";
            // The four known executables are tried in this order, and the first one that exists is
            // returned.
            if (File.Exists(p1))
                tmp = p1;
            else if (File.Exists(p2))
                tmp = p2;
            else if (File.Exists(p3))
                tmp = p3;
            else if (File.Exists(p4))
                tmp = p4;
            else
            {
                // If none of them exists, the INI's MainApp value is tried first as a name under
                // AppFolder, then as a full path. If neither exists, the first known name is
                // returned even though that file is absent. An empty value makes the first
                // candidate the folder itself, which File.Exists rejects.
                tmp = FolderUtility.AppFolder + IniClass.GetIniSectionKey("Upgrade", "MainApp", FolderUtility.ConfigInifile).Trim();
                if (tmp.Length == 0 || !File.Exists(tmp))
                {
                    tmp = IniClass.GetIniSectionKey("Upgrade", "MainApp", FolderUtility.ConfigInifile).Trim();
                    if (!File.Exists(tmp))
                        tmp = FolderUtility.AppFolder + "iphone pc suite.exe";
                }
            }
            return tmp;
        }

        /// <summary>
        /// With bKill false, returns true at the first process named after the main app or
        /// phonedaemon. With bKill true, kills every such process, waits up to ten seconds for
        /// each, and returns whether any was found.
        /// </summary>
        public static bool CheckProcess(bool bKill)
        {
            Int32 count = 0;
            Process[] myProcess = Process.GetProcesses();
            foreach (Process tmp in myProcess)
            {
                // Mono reads a process's name only when asked; one that has ended by then is passed.
                string name;
                try
                {
                    name = tmp.ProcessName.ToLower();
                }
                catch (InvalidOperationException)
                {
                    continue;
                }
                // Names are compared in lower case against the main app's file name without
                // extension, for example "iphone pc suite". GetMainApp is evaluated again for
                // every process.
                if (name == Path.GetFileNameWithoutExtension(GetMainApp()).ToLower()
                        || name == "phonedaemon")
                {
                    if (!bKill)
                        return true; // running
                    else
                    {
                        tmp.Kill();
                        tmp.WaitForExit(10000);
                        count++;
                    }
                }
            }

            if (count == 0)
                return false;
            else
                return true;
        }
    }
}

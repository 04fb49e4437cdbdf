/*
 * Builds the fixed folder and file paths the updater uses, and creates or removes those folders.
 * Application paths start from the running executable's folder, user data paths from the Documents
 * folder, and scratch paths from the TEMP environment variable. Each folder path ends in a single
 * backslash, so names can be added by plain concatenation. The create and delete helpers catch
 * every exception and report it only as a false result.
 */
namespace AutoUpdater2
{
    using System;
    using System.IO;

    internal class FolderUtility
    {
        /// <summary>
        /// Returns the folder of the running executable after PathFormat, so an executable in
        /// C:\App gives C:\App\.
        /// </summary>
        public static string AppFolder
        {
            get
            {
                string exeFolder = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
                return FolderUtility.PathFormat(exeFolder);
            }
        }

        public static string UpdateFolder
        {
            get
            {
                return (FolderUtility.AppFolder + @"Updater\");
            }
        }

        /// <summary>
        /// Trims any trailing backslash from the Documents path before adding the fixed subfolder,
        /// so each join has exactly one separator.
        /// </summary>
        public static string MobileFolder
        {
            get
            {
                string personalFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                return (personalFolder.TrimEnd(new char[] { '\\' }) + @"\cynenex Mobile\iPhone\");
            }
        }

        public static string DataFolder
        {
            get
            {
                return (FolderUtility.MobileFolder + @"Data\");
            }
        }

        public static string BackupFolder
        {
            get
            {
                return (FolderUtility.MobileFolder + @"Backup\");
            }
        }

        public static string ScreenSnapFolder
        {
            get
            {
                return (FolderUtility.MobileFolder + @"ScreenSnap\");
            }
        }

        public static string PcSuiteFolder
        {
            get
            {
                // Reads TEMP on every access. If the variable is unset, PathFormat receives null
                // and throws.
                return (FolderUtility.PathFormat(Environment.GetEnvironmentVariable("TEMP")) + @"PC Suite\");
            }
        }

        public static string TempFolder
        {
            get
            {
                return (FolderUtility.PcSuiteFolder + @"temp\");
            }
        }

        public static string UpdaterApp
        {
            get
            {
                return (FolderUtility.AppFolder + @"AutoUpgrade.exe");
            }
        }

        /// <summary>
        /// Points to the copy of AutoUpgrade.exe inside UpdateFolder rather than the one in
        /// AppFolder.
        /// </summary>
        public static string NewUpdaterApp
        {
            get
            {
                return (FolderUtility.AppFolder + @"Updater\AutoUpgrade.exe");
            }
        }

        public static string DllsFolder
        {
            get
            {
                return (FolderUtility.AppFolder + @"Dlls\");
            }
        }

        public static string NetworkErrorHtml
        {
            get
            {
                return (FolderUtility.AppFolder + @"html\local\disconnected.html");
            }
        }

        public static string ConfigInifile
        {
            get
            {
                return (FolderUtility.AppFolder + "Settings.ini");
            }
        }

        public static string Launcher
        {
            get
            {
                return (FolderUtility.AppFolder + "Launcher.exe");
            }
        }

        /// <summary>
        /// Holds the saved list of pending package entries, which Updater writes and reads as an
        /// INI file.
        /// </summary>
        public static string UpdateFileList
        {
            get
            {
                return (FolderUtility.UpdateFolder + "FileList.list");
            }
        }

        /// <summary>
        /// Creates each working folder that is missing. Directory.CreateDirectory also creates
        /// missing parents, so nested folders such as TempFolder do not depend on this order. The
        /// first failure stops the sequence and returns false, and the folders made so far stay in
        /// place.
        /// </summary>
        public static bool CheckFolder()
        {
            try
            {
                if (!Directory.Exists(FolderUtility.PcSuiteFolder))
                {
                    Directory.CreateDirectory(FolderUtility.PcSuiteFolder);
                }
                if (!Directory.Exists(FolderUtility.TempFolder))
                {
                    Directory.CreateDirectory(FolderUtility.TempFolder);
                }
                if (!Directory.Exists(FolderUtility.DllsFolder))
                {
                    Directory.CreateDirectory(FolderUtility.DllsFolder);
                }
                if (!Directory.Exists(FolderUtility.DataFolder))
                {
                    Directory.CreateDirectory(FolderUtility.DataFolder);
                }
                if (!Directory.Exists(FolderUtility.BackupFolder))
                {
                    Directory.CreateDirectory(FolderUtility.BackupFolder);
                }
                if (!Directory.Exists(FolderUtility.ScreenSnapFolder))
                {
                    Directory.CreateDirectory(FolderUtility.ScreenSnapFolder);
                }
                if (!Directory.Exists(FolderUtility.UpdateFolder))
                {
                    Directory.CreateDirectory(FolderUtility.UpdateFolder);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Returns whether the folder exists after the attempt, not just whether creation threw.
        /// Any exception gives false.
        /// </summary>
        public static bool CheckFolder(string path)
        {
            try
            {
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                return Directory.Exists(path);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Deletes PcSuiteFolder recursively, which also removes TempFolder inside it. A folder
        /// that does not exist counts as success.
        /// </summary>
        public static bool ClearFolder()
        {
            try
            {
                if (Directory.Exists(FolderUtility.PcSuiteFolder))
                {
                    Directory.Delete(FolderUtility.PcSuiteFolder, true);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Deletes any folder recursively. Returns true when the folder was missing or is removed,
        /// and false when deletion threw.
        /// </summary>
        public static bool ClearFolder(string path)
        {
            try
            {
                if (Directory.Exists(path))
                {
                    Directory.Delete(path, true);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Turns forward slashes into backslashes, strips every trailing backslash and adds exactly
        /// one. For example "C:/App//" becomes "C:\App\", and an empty string becomes "\". A null
        /// path throws.
        /// </summary>
        public static string PathFormat(string path)
        {
            return (path.Replace("/", @"\").TrimEnd(new char[] { '\\' }) + @"\");
        }
    }
}

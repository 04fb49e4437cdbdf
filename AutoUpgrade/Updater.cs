/*
 * Downloads and installs update packages for the application, driven by a remote INI
 * configuration. CheckUpdate either finds a complete, verified set of packages already in the
 * update folder, or starts a background check that compares server and local versions and fills
 * the mandatory and optional entry lists. PrepareUpdate then saves those lists to the local file
 * list and downloads each missing zip. DoUpdate reloads that list, verifies every zip's hash and
 * extracts each one into the application folder. The workers share the entry lists and version
 * fields, take objLock with TryEnter so an overlapping call just returns, and report through
 * UpdateEvent.
 */
namespace AutoUpdater2
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Net.NetworkInformation;
    using System.Runtime.InteropServices;
    using System.Security.Cryptography;
    using System.Text;
    using System.Threading;
    using System.Windows.Forms;
    using ICSharpCode.SharpZipLib.Zip;

    internal class Updater
    {
        /// <summary>
        /// Single callback for every stage. It is raised on whichever thread does the work, which
        /// for the asynchronous methods is a new worker thread.
        /// </summary>
        public Updater.UpdateEventHander UpdateEvent;
        /// <summary>
        /// Decides whether optional entries are counted, saved and downloaded along with the
        /// mandatory ones. SaveFileList and DownloadUpdate read it, so it must be set before
        /// PrepareUpdate.
        /// </summary>
        private bool m_bInstallOpt;
        private string m_strHistory;
        private string m_strLastDate;
        private string m_strNewOptVer;
        private string m_strNewVer;
        private string m_strOptHistory;
        private string m_strOptLastDate;
        /// <summary>
        /// Mandatory entries. The network check fills this with files that differ locally.
        /// Reloading the saved file list refills it, and the list then holds the saved optional
        /// entries too.
        /// </summary>
        private List<UpgradeInfo> m_lstMustInfo;
        private List<UpgradeInfo> m_lstOptInfo;
        /// <summary>
        /// Guards the PrepareUpdate and DoUpdate workers. They use TryEnter, so a second run while
        /// one holds the lock returns without raising any event.
        /// </summary>
        private readonly object objLock;

        public Updater()
        {
            this.objLock = new object();
            this.m_lstMustInfo = new List<UpgradeInfo>();
            this.m_lstOptInfo = new List<UpgradeInfo>();
        }

        /// <summary>
        /// When a previously downloaded set is complete and valid, raises DOWNLOAD_FINISHED on the
        /// caller's thread so the caller can go straight to DoUpdate. Otherwise the network check
        /// runs on a new thread and ends with ERROR or CHECK_FINISHED.
        /// </summary>
        public void CheckUpdate()
        {
            if (this._IsLocalUpdateAvailable())
            {
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.DOWNLOAD_FINISHED));
                }
            }
            else
            {
                this.CheckNetUpdate();
            }
        }

        /// <summary>
        /// Loads the saved file list into m_lstMustInfo and requires every listed zip to exist with
        /// its recorded ZipHash. A zip with a wrong hash is deleted, so the next download fetches
        /// it again. If any entry fails, the list is emptied and false is returned, so DoUpdate
        /// rejects a partial set. ParseFileList also overwrites m_strNewVer and m_strLastDate from
        /// the list's _SERVER_VER_ section.
        /// </summary>
        private bool _IsLocalUpdateAvailable()
        {
            if (!File.Exists(FolderUtility.UpdateFileList))
            {
                return false;
            }
            this.m_lstMustInfo = this.ParseFileList(FolderUtility.UpdateFileList);
            if (this.m_lstMustInfo.Count == 0)
            {
                return false;
            }
            int nInvalid = 0;
            foreach (UpgradeInfo info in this.m_lstMustInfo)
            {
                string strZipPath = FolderUtility.UpdateFolder + info.strZipFileName;
                if (!File.Exists(strZipPath))
                {
                    nInvalid++;
                }
                else if (!this.VerifyFileHash(strZipPath, info.strZipHash))
                {
                    File.Delete(strZipPath);
                    nInvalid++;
                }
            }
            if (nInvalid > 0)
            {
                this.m_lstMustInfo.Clear();
            }
            return nInvalid == 0;
        }

        private void CheckNetUpdate()
        {
            Thread thread = new Thread(new ThreadStart(this._CheckNetUpdate));
            thread.Start();
        }

        /// <summary>
        /// Downloads the mandatory zips into UpdateFolder, then the optional ones when
        /// NeedInstallOpt is set. A zip already present with a matching ZipHash is reused; any
        /// other is fetched, and the fetched file's hash is only checked later, when the saved list
        /// is reloaded. The first failed download raises ERROR and returns false. Progress counts
        /// one step per entry over Count: 3 mandatory and 2 optional entries give Total 5 and
        /// Finished 1 to 5.
        /// </summary>
        private bool DownloadUpdate()
        {
            HttpClass http = new HttpClass();
            int nIndex = 0;
            FolderUtility.CheckFolder(FolderUtility.UpdateFolder);
            UpdateEventArgs args;
            using (List<UpgradeInfo>.Enumerator mustEnumerator = this.m_lstMustInfo.GetEnumerator())
            {
                while (mustEnumerator.MoveNext())
                {
                    UpgradeInfo info = mustEnumerator.Current;
                    if ((!File.Exists(FolderUtility.UpdateFolder + info.strZipFileName) || !this.VerifyFileHash(FolderUtility.UpdateFolder + info.strZipFileName, info.strZipHash)) && !http.DownLoadFile(info.strDownUrl, FolderUtility.UpdateFolder + info.strZipFileName))
                    {
                        if (this.UpdateEvent != null)
                        {
                            args = new UpdateEventArgs(EVENT_TYPE.ERROR, string.Format("下载更新文件 {0} 失败", info.strFileName));
                            this.UpdateEvent.Invoke(this, args);
                        }
                        return false;
                    }
                    nIndex++;
                    if (this.UpdateEvent != null)
                    {
                        args = new UpdateEventArgs(EVENT_TYPE.DOWNLOADING_FILE);
                        args.Total = this.Count;
                        args.Finished = nIndex;
                        this.UpdateEvent.Invoke(this, args);
                    }
                }
            }
            if (this.NeedInstallOpt)
            {
                using (List<UpgradeInfo>.Enumerator optEnumerator = this.m_lstOptInfo.GetEnumerator())
                {
                    while (optEnumerator.MoveNext())
                    {
                        UpgradeInfo info = optEnumerator.Current;
                        if ((!File.Exists(FolderUtility.UpdateFolder + info.strZipFileName) || !this.VerifyFileHash(FolderUtility.UpdateFolder + info.strZipFileName, info.strZipHash)) && !http.DownLoadFile(info.strDownUrl, FolderUtility.UpdateFolder + info.strZipFileName))
                        {
                            if (this.UpdateEvent != null)
                            {
                                args = new UpdateEventArgs(EVENT_TYPE.ERROR, string.Format("下载更新文件 {0} 失败", info.strFileName));
                                this.UpdateEvent.Invoke(this, args);
                            }
                            return false;
                        }
                        nIndex++;
                        if (this.UpdateEvent != null)
                        {
                            args = new UpdateEventArgs(EVENT_TYPE.DOWNLOADING_FILE);
                            args.Total = this.Count;
                            args.Finished = nIndex;
                            this.UpdateEvent.Invoke(this, args);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns an empty list when the URL is unreachable or the download yields no file, so
        /// callers treat a failed fetch the same as having nothing to update.
        /// </summary>
        private List<UpgradeInfo> DownloadUpdateFileList(string strUrl)
        {
            List<UpgradeInfo> lstInfo = new List<UpgradeInfo>();
            if (!this.PingUrl(strUrl))
            {
                return lstInfo;
            }
            HttpClass http = new HttpClass();
            string strFile = http.DownLoadFile(strUrl);
            if (!File.Exists(strFile))
            {
                return lstInfo;
            }
            return this.ParseFileList(strFile);
        }

        /// <summary>
        /// Compares the server configuration with the local version and fills the two entry lists
        /// with packages that actually differ. The server URL comes from the Upgrade section of the
        /// local Settings.ini. If that URL cannot be reached or the configuration cannot be
        /// downloaded, ERROR is raised and the check ends without CHECK_FINISHED.
        /// </summary>
        private void _CheckNetUpdate() // 检查网络升级
        {
            // 检查网络升级中
            if (this.UpdateEvent != null)
            {
                this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.CHECKING_UPGRADE));
            }
            // 读取配置文件Upgrade段，URL键key值
            string upgradeUrl = IniClass.GetIniSectionKey("Upgrade", "URL", FolderUtility.ConfigInifile);
            if (upgradeUrl.Length == 0 || !this.PingUrl(upgradeUrl))
            {
                // 无法联系升级服务器
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, "无法联系升级服务器"));
                }
                return;
            }
            // 下载升级配置文件
            HttpClass http = new HttpClass();
            string upgradeConfigFile = http.DownLoadFile(upgradeUrl);
            if (!File.Exists(upgradeConfigFile))
            {
                // 下载升级配置文件失败
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, "下载升级配置文件失败"));
                }
                return;
            }
            // 读取Update段，Version键key值
            this.m_strNewVer = IniClass.GetIniSectionKey("Update", "Version", upgradeConfigFile);
            this.m_strNewOptVer = IniClass.GetIniSectionKey("OptUpdate", "Version", upgradeConfigFile);
            // 读取Update段，LastDate键key值
            this.m_strLastDate = IniClass.GetIniSectionKey("Update", "LastDate", upgradeConfigFile);
            this.m_strOptLastDate = IniClass.GetIniSectionKey("OptUpdate", "LastDate", upgradeConfigFile);
            string updateHistoryUrl = IniClass.GetIniSectionKey("Update", "HisUrl", upgradeConfigFile);
            string optUpdateHistoryUrl = IniClass.GetIniSectionKey("OptUpdate", "HisUrl", upgradeConfigFile);
            // LastUpgrade is the LastDate that the last finished DoUpdate recorded. It breaks ties
            // when the versions are equal.
            string strLast = IniClass.GetIniSectionKey("Upgrade", "LastUpgrade", FolderUtility.ConfigInifile);
            bool bNeedMustUpdate = false;
            bool bNeedOptUpdate = false;
            // Each flag, when set, skips fetching the matching package list below. The mandatory
            // flag is set when the server version is lower than the local one, or equal to it with
            // a server LastDate lower than LastUpgrade, for example server 5 against a recorded 7.
            // Both flags start false, and any exception, such as an unparsable version or date,
            // leaves them as far as they had been set.
            try
            {
                // 获取更新文件的Update段，Version键的key值
                Version vNew = new Version(this.m_strNewVer);
                // 获取更新文件的OptUpdate段，Version键的key值
                Version vOptNew = new Version(string.IsNullOrEmpty(this.m_strNewOptVer) ? "1.0.0.0" : this.m_strNewOptVer);
                // 当前程序的版本
                Version vOld = new Version(Program.GetVersion(Program.GetMainApp()));
                if (vNew.CompareTo(vOld) < 0)
                {
                    bNeedMustUpdate = true;
                }
                else if (vNew.CompareTo(vOld) == 0 && Convert.ToUInt64(this.m_strLastDate) < Convert.ToUInt64(strLast))
                {
                    bNeedMustUpdate = true;
                }
                // The optional flag follows the same rule with the OptUpdate version and date. A
                // missing optional version counts as 1.0.0.0.
                if (vOptNew.CompareTo(vOld) < 0)
                {
                    bNeedOptUpdate = true;
                }
                else if (vOptNew.CompareTo(vOld) == 0 && Convert.ToUInt64(this.m_strOptLastDate) < Convert.ToUInt64(strLast))
                {
                    bNeedOptUpdate = true;
                }
                if (!bNeedMustUpdate && !bNeedOptUpdate)
                {
                    if (vOptNew.CompareTo(vNew) < 0)
                    {
                        bNeedOptUpdate = true;
                    }
                }
            }
            catch (Exception)
            {
            }
            // Fetches the mandatory list and keeps only entries whose installed file is missing or
            // has a different hash.
            if (!bNeedMustUpdate)
            {
                string url = "";
                // 得到更新包访问的URL
                url = IniClass.GetIniSectionKey("Update", "PkgUrl", upgradeConfigFile);
                // 下载更新文件列表，并parse、赋值m_lstMustInfo对象
                this.m_lstMustInfo = this.DownloadUpdateFileList(url);
                this.m_lstMustInfo = this.GetActureNeedToUpdate(this.m_lstMustInfo);
                // A list whose only changed entry is settings.ini is dropped, so a change to that
                // file alone is not offered as an update. Otherwise the release history is fetched
                // for display.
                if (this.m_lstMustInfo.Count == 1 && this.m_lstMustInfo[0].strFileName.ToLower().EndsWith("settings.ini"))
                {
                    this.m_lstMustInfo.Clear();
                }
                else
                {
                    string strHistoryTxt = http.DownLoadFile(updateHistoryUrl);
                    StreamReader oRead;
                    if (File.Exists(strHistoryTxt))
                    {
                        // Encoding.Default reads the history with the system ANSI code page.
                        oRead = new StreamReader(strHistoryTxt, Encoding.Default);
                        this.m_strHistory = oRead.ReadToEnd();
                        oRead.Close();
                    }
                    // A missing or empty history falls back to a fixed placeholder text.
                    if (this.m_strHistory == null || this.m_strHistory.Length == 0)
                    {
                        this.m_strHistory = "暂无";
                    }
                }
            }
            // Runs the same steps for the optional package list and its history, taken from the
            // OptUpdate section.
            if (!bNeedOptUpdate)
            {
                string url = "";
                url = IniClass.GetIniSectionKey("OptUpdate", "PkgUrl", upgradeConfigFile);
                this.m_lstOptInfo = this.DownloadUpdateFileList(url);
                this.m_lstOptInfo = this.GetActureNeedToUpdate(this.m_lstOptInfo);
                if (this.m_lstOptInfo.Count == 1 && this.m_lstOptInfo[0].strFileName.ToLower().EndsWith("settings.ini"))
                {
                    this.m_lstOptInfo.Clear();
                }
                else
                {
                    string strHistoryTxt = http.DownLoadFile(optUpdateHistoryUrl);
                    StreamReader oRead;
                    if (File.Exists(strHistoryTxt))
                    {
                        oRead = new StreamReader(strHistoryTxt, Encoding.Default);
                        this.m_strOptHistory = oRead.ReadToEnd();
                        oRead.Close();
                    }
                    if (this.m_strOptHistory == null || this.m_strOptHistory.Length == 0)
                    {
                        this.m_strOptHistory = "暂无";
                    }
                }
            }
            // CHECK_FINISHED is raised even when both lists end up empty. Callers can read
            // MustCount and OptionalCount to tell.
            if (this.UpdateEvent != null)
            {
                UpdateEventArgs args = new UpdateEventArgs(EVENT_TYPE.CHECK_FINISHED);
                this.UpdateEvent.Invoke(this, args);
            }
        }

        /// <summary>
        /// Win32 query that PingUrl uses as a quick check before sending any request. True means
        /// the system reports an internet connection.
        /// </summary>
        [DllImport("wininet.dll", EntryPoint = "InternetGetConnectedState")]
        private static extern bool InternetGetConnectedState(out int connectionDescription, int reservedValue);

        /// <summary>
        /// Installs the downloaded set. It clears both lists and reloads them from the saved file
        /// list, so the optional entries that PrepareUpdate saved now sit in m_lstMustInfo and
        /// Count equals that list's size. Every exit releases objLock before raising its event. On
        /// success it deletes the file list and stores the list's LastDate as LastUpgrade for the
        /// next version comparison.
        /// </summary>
        private void _DoUpdate()
        {
            if (!Monitor.TryEnter(this.objLock))
            {
                return;
            }
            this.m_lstMustInfo.Clear();
            this.m_lstOptInfo.Clear();
            UpdateEventArgs args; // 声明并实例化了事件变量
            // A verification failure stops the run before any installed file is touched.
            if (!this._IsLocalUpdateAvailable())
            {
                Monitor.Exit(this.objLock);
                if (this.UpdateEvent != null)
                {
                    args = new UpdateEventArgs(EVENT_TYPE.ERROR, "升级文件校验失败！");
                    this.UpdateEvent.Invoke(this, args);
                }
                return;
            }
            int nIndex = 0;
            if (this.UpdateEvent != null)
            {
                args = new UpdateEventArgs(EVENT_TYPE.UPGRADING);
                args.Total = this.Count;
                args.Finished = nIndex;
                this.UpdateEvent.Invoke(this, args);
            }
            // When the set contains the updater itself, only that file is replaced and the run
            // ends with SELF_UPGRADE. The other entries stay in the rewritten file list.
            if (this.UpdateMyself())
            {
                Monitor.Exit(this.objLock);
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.SELF_UPGRADE));
                }
                return;
            }
            foreach (UpgradeInfo info in this.m_lstMustInfo)
            {
                string strZipPath = FolderUtility.UpdateFolder + info.strZipFileName;
                string strDst = FolderUtility.AppFolder + info.strPath + info.strFileName;
                // The installed settings.ini is not overwritten. Its zip is extracted to
                // TempFolder, and only the Upgrade URL value is copied into the installed file, so
                // the other local settings are kept.
                if (strDst.ToLower().EndsWith("settings.ini"))
                {
                    if (!this.unzip(strZipPath, FolderUtility.TempFolder))
                    {
                        Monitor.Exit(this.objLock);
                        if (this.UpdateEvent != null)
                        {
                            this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, string.Format("目标文件 {0} 写入失败", strDst)));
                        }
                        return;
                    }
                    // The value is read from settings.ini directly in TempFolder, so the archive
                    // entry must sit at its root under that name.
                    IniClass.SetIniSectionKey("Upgrade", "URL",
                        IniClass.GetIniSectionKey("Upgrade", "URL", FolderUtility.TempFolder + @"settings.ini"), strDst);
                }
                else if (!this.UnzipAndDelSrc(strZipPath, strDst))
                {
                    // UnzipAndDelSrc has already raised its own ERROR event, so this path only
                    // releases the lock.
                    Monitor.Exit(this.objLock);
                    return;
                }
                nIndex++;
                if (this.UpdateEvent != null)
                {
                    args = new UpdateEventArgs(EVENT_TYPE.UPGRADING);
                    args.Total = this.Count;
                    args.Finished = nIndex;
                    this.UpdateEvent.Invoke(this, args);
                }
            }
            // Deleting the list marks the set as applied, so the next CheckUpdate goes to the
            // network check instead of offering this set again.
            File.Delete(FolderUtility.UpdateFileList);
            IniClass.SetIniSectionKey("Upgrade", "LastUpgrade", this.m_strLastDate, FolderUtility.ConfigInifile);
            Monitor.Exit(this.objLock);
            if (this.UpdateEvent != null)
            {
                this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.UPGRADE_FINISHED));
            }
        }

        public void DoUpdate()
        {
            Thread thread = new Thread(new ThreadStart(this._DoUpdate));
            thread.Start();
        }

        /// <summary>
        /// Keeps entries whose target file is missing or whose MD5 differs from Hash. Entries for
        /// autoupgrade.exe are checked directly in AppFolder, ignoring their Path; all others are
        /// checked at AppFolder plus Path plus file name.
        /// </summary>
        private List<UpgradeInfo> GetActureNeedToUpdate(List<UpgradeInfo> lstInfo)
        {
            List<UpgradeInfo> lstNeedToUpgrade = new List<UpgradeInfo>();
            using (List<UpgradeInfo>.Enumerator enumerator = lstInfo.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    UpgradeInfo info = enumerator.Current;
                    string strDst = "";
                    if (info.strFileName.ToLower().EndsWith("autoupgrade.exe"))
                    {
                        strDst = FolderUtility.AppFolder + info.strFileName;
                    }
                    else
                    {
                        strDst = FolderUtility.AppFolder + info.strPath + info.strFileName;
                    }
                    if (!File.Exists(strDst) || !this.VerifyFileHash(strDst, info.strHash))
                    {
                        lstNeedToUpgrade.Add(info);
                    }
                }
            }
            return lstNeedToUpgrade;
        }

        /// <summary>
        /// Returns the MD5 of the file's bytes as Base64. Returns an empty string when the file
        /// cannot be read, which fails any comparison with a non-empty stored hash.
        /// </summary>
        private string GetHash(string filePath)
        {
            try
            {
                FileStream file = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider();
                byte[] retVal = md5.ComputeHash(file);
                file.Close();
                return Convert.ToBase64String(retVal);
            }
            catch (Exception)
            {
            }
            return "";
        }

        /// <summary>
        /// Background step after the check. It writes the entry lists to the file list and
        /// downloads the zips.
        /// </summary>
        public void PrepareUpdate()
        {
            Thread thread = new Thread(new ThreadStart(this._PrepareUpdate));
            thread.Start();
        }

        /// <summary>
        /// Makes up to three attempts and stops at the first success. Each attempt needs the system
        /// to report a connection, then a HEAD request (following redirects, with a 3000 ms
        /// timeout) that answers 200 OK. Any exception counts as a failed attempt, including an
        /// error status that makes GetResponse throw.
        /// </summary>
        private bool PingUrl(string strUrl)
        {
            bool bRet = false;
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    int desc = 0;
                    bRet = InternetGetConnectedState(out desc, 0);
                    if (bRet)
                    {
                        HttpWebRequest req = WebRequest.Create(strUrl) as HttpWebRequest;
                        req.Method = "HEAD";
                        req.AllowAutoRedirect = true;
                        req.Timeout = 3000;
                        req.KeepAlive = false;
                        HttpWebResponse rsp = req.GetResponse() as HttpWebResponse;
                        bRet = rsp.StatusCode == HttpStatusCode.OK;
                        rsp.Close();
                    }
                }
                catch (Exception)
                {
                    bRet = false;
                }
                if (bRet)
                {
                    break;
                }
            }
            return bRet;
        }

        /// <summary>
        /// Reads an INI file in which each section name is one entry. GetIniAllSection returns the
        /// names separated by NUL characters, and the empty pieces from the split are skipped. The
        /// _SERVER_VER_ section, matched case-insensitively, sets m_strNewVer and m_strLastDate
        /// instead of adding an entry.
        /// </summary>
        private List<UpgradeInfo> ParseFileList(string strPath)
        {
            List<UpgradeInfo> lstInfo = new List<UpgradeInfo>();
            string value = IniClass.GetIniAllSection(strPath);
            string[] sections = value.Split(new char[] { '\0' });
            foreach (string section in sections)
            {
                if (section.Length > 0)
                {
                    if (section.ToUpper().CompareTo("_SERVER_VER_") == 0)
                    {
                        this.m_strNewVer = IniClass.GetIniSectionKey(section, "Version", strPath);
                        this.m_strLastDate = IniClass.GetIniSectionKey(section, "LastDate", strPath);
                    }
                    else
                    {
                        UpgradeInfo info = new UpgradeInfo();
                        info.strDownUrl = IniClass.GetIniSectionKey(section, "PkgUrl", strPath);
                        info.strHash = IniClass.GetIniSectionKey(section, "Hash", strPath);
                        info.strZipHash = IniClass.GetIniSectionKey(section, "ZipHash", strPath);
                        // Path always ends in exactly one backslash, so an empty Path becomes "\".
                        // SaveFileList stores the path trimmed, and this line restores the
                        // separator.
                        info.strPath = IniClass.GetIniSectionKey(section, "Path", strPath).TrimEnd(new char[] { '\\' }) + @"\";
                        // The zip name is the URL text after its last slash: a PkgUrl ending in
                        // /pkg/a.zip gives a.zip. A URL with no slash keeps the whole text.
                        info.strZipFileName = info.strDownUrl.Substring(info.strDownUrl.LastIndexOf("/") + 1);
                        info.strFileName = section;
                        // The section name may carry a relative folder, such as sub\a.dll. Only
                        // the part after the last backslash is kept as the file name.
                        if (info.strFileName.LastIndexOf("\\") >= 0)
                        {
                            info.strFileName = info.strFileName.Substring(info.strFileName.LastIndexOf("\\") + 1);
                        }
                        lstInfo.Add(info);
                    }
                }
            }
            return lstInfo;
        }

        /// <summary>
        /// Starts from a fresh file list, so entries from an earlier run cannot mix in.
        /// DOWNLOAD_FINISHED is raised only on success. On failure the lock is still released, and
        /// the caller relies on the ERROR event that DownloadUpdate already raised.
        /// </summary>
        private void _PrepareUpdate()
        {
            if (!Monitor.TryEnter(this.objLock))
            {
                return;
            }
            if (File.Exists(FolderUtility.UpdateFileList))
            {
                File.Delete(FolderUtility.UpdateFileList);
            }
            this.SaveFileList();
            UpdateEventArgs args;
            if (this.UpdateEvent != null)
            {
                args = new UpdateEventArgs(EVENT_TYPE.DOWNLOADING_FILE);
                args.Total = this.Count;
                args.Finished = 0;
                this.UpdateEvent.Invoke(this, args);
            }
            bool bRes = this.DownloadUpdate();
            Monitor.Exit(this.objLock);
            if (bRes && this.UpdateEvent != null)
            {
                this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.DOWNLOAD_FINISHED));
            }
        }

        /// <summary>
        /// Writes the lists in the format ParseFileList reads back. The _SERVER_VER_ section gets
        /// the optional version and date when NeedInstallOpt is set, otherwise the mandatory ones.
        /// DoUpdate later records that date as LastUpgrade.
        /// </summary>
        private void SaveFileList()
        {
            string strPath = FolderUtility.UpdateFileList;
            IniClass.SetIniSectionKey("_SERVER_VER_", "Version", this.NeedInstallOpt ? this.NewOptVer : this.NewVer, strPath);
            IniClass.SetIniSectionKey("_SERVER_VER_", "LastDate", this.NeedInstallOpt ? this.m_strOptLastDate : this.m_strLastDate, strPath);
            foreach (UpgradeInfo info in this.m_lstMustInfo)
            {
                // The section name is Path plus file name with leading backslashes removed: Path
                // "\" and a.dll give a.dll, and Path sub\ gives sub\a.dll.
                string section = info.strPath + info.strFileName;
                // Keys are passed to SetIniSectionAllKey as NUL-separated key=value pairs, ending
                // with an extra NUL.
                string strKeyAll = "Hash=" + info.strHash + "\0";
                strKeyAll = strKeyAll + "Path=" + info.strPath.TrimEnd(new char[] { '\\' }) + "\0";
                strKeyAll = strKeyAll + "PkgUrl=" + info.strDownUrl + "\0";
                strKeyAll = strKeyAll + "ZipHash=" + info.strZipHash + "\0";
                strKeyAll = strKeyAll + "\0";
                section = section.TrimStart(new char[] { '\\' });
                IniClass.SetIniSectionAllKey(section, strKeyAll, strPath);
            }
            // Optional entries go into the same file as the mandatory ones, so once reloaded they
            // can no longer be told apart.
            if (this.NeedInstallOpt)
            {
                foreach (UpgradeInfo optInfo in this.m_lstOptInfo)
                {
                    string optSection = optInfo.strPath + optInfo.strFileName;
                    string strKey = "Hash=" + optInfo.strHash + "\0";
                    strKey = strKey + "Path=" + optInfo.strPath.TrimEnd(new char[] { '\\' }) + "\0";
                    strKey = strKey + "PkgUrl=" + optInfo.strDownUrl + "\0";
                    strKey = strKey + "ZipHash=" + optInfo.strZipHash + "\0";
                    strKey = strKey + "\0";
                    optSection = optSection.TrimStart(new char[] { '\\' });
                    IniClass.SetIniSectionAllKey(optSection, strKey, strPath);
                }
            }
        }

        /// <summary>
        /// Replaces one installed file from its zip and then deletes the zip. A read-only target
        /// stops it before extraction. An extraction or delete failure raises ERROR naming the file
        /// and returns false.
        /// </summary>
        private bool UnzipAndDelSrc(string strSrc, string strDst)
        {
            if (File.Exists(strDst))
            {
                FileInfo fInfoOld = new FileInfo(strDst);
                if ((fInfoOld.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                {
                    if (this.UpdateEvent != null)
                    {
                        string msg = string.Format("目标文件 {0} 不可写入", strDst);
                        this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, msg));
                    }
                    return false;
                }
            }
            if (!this.unzip(strSrc, strDst))
            {
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, string.Format("目标文件 {0} 写入失败", strDst)));
                }
                return false;
            }
            try
            {
                File.Delete(strSrc);
            }
            catch (Exception)
            {
                if (this.UpdateEvent != null)
                {
                    this.UpdateEvent.Invoke(this, new UpdateEventArgs(EVENT_TYPE.ERROR, string.Format("删除更新文件 {0} 失败", strSrc)));
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Extracts every file entry of the zip into the folder of unzipTo, which is a destination
        /// file path. The entry's own name, not unzipTo's file name, decides the output name. For
        /// example, with unzipTo C:\App\sub\a.dll, entry a.dll writes C:\App\sub\a.dll and entry
        /// x/b.dll writes C:\App\sub\x\b.dll. Any exception returns false, and the finally block
        /// closes whatever streams are still open.
        /// </summary>
        private bool unzip(string zipfile, string unzipTo)
        {
            ZipInputStream inputStream = null;
            FileStream streamWriter = null;
            try
            {
                inputStream = new ZipInputStream(File.OpenRead(zipfile));
                while (true)
                {
                    ZipEntry ent = inputStream.GetNextEntry();
                    if (ent == null)
                    {
                        break;
                    }
                    string path = Path.GetDirectoryName(unzipTo);
                    string fileName = Path.GetFileName(ent.Name);
                    // GetDirectoryName returns null for a root such as C:\. In that case unzipTo
                    // itself becomes the base folder.
                    if (path == null)
                    {
                        path = unzipTo;
                    }
                    path = path + (path.EndsWith(@"\") ? "" : @"\");
                    string baseFolder = path;
                    // Directory entries have an empty file name and are skipped.
                    if (fileName != string.Empty)
                    {
                        try
                        {
                            path = path + ent.Name;
                            path = path.Replace("/", @"\");
                            path = path.Substring(0, path.LastIndexOf(@"\") + 1);
                            string target = path + fileName;
                            // Entries whose resolved folder or file would fall outside the base
                            // folder, such as names containing ..\, are skipped rather than
                            // written.
                            if (!IsInsideFolder(baseFolder, path) || !IsInsideFolder(baseFolder, target))
                            {
                                continue;
                            }
                            if (!Directory.Exists(path))
                            {
                                Directory.CreateDirectory(path);
                            }
                            // Under Mono the running AutoUpgrade.exe is mapped from its file: a new file takes its
                            // place, so that the old one is not rewritten under it.
                            File.Delete(target);
                            streamWriter = File.Create(target);
                            // Copies the entry in chunks until Read returns zero at its end.
                            int size = 0x800;
                            byte[] data = new byte[0x7ff];
                            while (true)
                            {
                                size = inputStream.Read(data, 0, data.Length);
                                if (size <= 0)
                                {
                                    break;
                                }
                                streamWriter.Write(data, 0, size);
                            }
                            streamWriter.Close();
                        }
                        catch (Exception)
                        {
                            // A failure on one entry ends the whole extraction with false. Files
                            // already written stay in place.
                            return false;
                        }
                    }
                }
                inputStream.Close();
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                if (streamWriter != null)
                {
                    streamWriter.Close();
                }
                if (inputStream != null)
                {
                    inputStream.Close();
                }
            }
            return true;
        }

        /// <summary>
        /// Compares full paths case-insensitively. A separator is added to the root so that C:\App
        /// does not match C:\Apple\x.
        /// </summary>
        private static bool IsInsideFolder(string folder, string target)
        {
            string root = Path.GetFullPath(folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(target).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Looks for the first autoupgrade.exe entry. When found, the entry is removed from
        /// m_lstMustInfo, extracted to its target, and the file list is rewritten without it, so a
        /// later DoUpdate can install the remaining entries. The loop stops right after the
        /// removal. The extraction result is not checked, so true only means the entry was present.
        /// </summary>
        private bool UpdateMyself()
        {
            bool bNeedUpMyself = false;
            using (List<UpgradeInfo>.Enumerator enumerator = this.m_lstMustInfo.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    UpgradeInfo info = enumerator.Current;
                    if (info.strFileName.ToLower().EndsWith("autoupgrade.exe"))
                    {
                        bNeedUpMyself = true;
                        if (!this.m_lstMustInfo.Remove(info))
                        {
                            MessageBox.Show("Oh... Can't remove item.");
                        }
                        string strZipPath = FolderUtility.UpdateFolder + info.strZipFileName;
                        string strDst = FolderUtility.AppFolder + info.strPath + info.strFileName;
                        this.UnzipAndDelSrc(strZipPath, strDst);
                        File.Delete(FolderUtility.UpdateFileList);
                        this.SaveFileList();
                        break;
                    }
                }
            }
            return bNeedUpMyself;
        }

        /// <summary>
        /// True only when the file exists and its Base64 MD5 equals the stored hash.
        /// </summary>
        private bool VerifyFileHash(string strFile, string strHash)
        {
            bool bRes = false;
            if (File.Exists(strFile))
            {
                string str = this.GetHash(strFile);
                if (str.CompareTo(strHash) == 0)
                {
                    bRes = true;
                }
            }
            return bRes;
        }

        #region property

        public bool NeedInstallOpt
        {
            get
            {
                return this.m_bInstallOpt;
            }
            set
            {
                this.m_bInstallOpt = value;
            }
        }

        /// <summary>
        /// Number of entries in this run's progress: the mandatory ones, plus the optional ones
        /// only when NeedInstallOpt is set.
        /// </summary>
        public int Count
        {
            get
            {
                return (this.m_lstMustInfo.Count + (this.NeedInstallOpt ? this.m_lstOptInfo.Count : 0));
            }
        }

        /// <summary>
        /// Returns 0 when the list is null.
        /// </summary>
        public int MustCount
        {
            get
            {
                if (this.m_lstMustInfo != null)
                {
                    return (this.m_lstMustInfo.Count);
                }
                return (0);
            }
        }

        public int OptionalCount
        {
            get
            {
                if (this.m_lstOptInfo != null)
                {
                    return (this.m_lstOptInfo.Count);
                }
                return (0);
            }
        }

        public string NewVer
        {
            get
            {
                return this.m_strNewVer;
            }
        }

        public string NewOptVer
        {
            get
            {
                return this.m_strNewOptVer;
            }
        }

        public string History
        {
            get
            {
                return this.m_strHistory;
            }
        }

        public string OptHistory
        {
            get
            {
                return this.m_strOptHistory;
            }
        }

        #endregion

        /// <summary>
        /// One package entry. strHash is the Base64 MD5 of the installed file and strZipHash that
        /// of the downloaded zip. strPath is a relative folder ending in a backslash, and
        /// strZipFileName is the last segment of strDownUrl.
        /// </summary>
        public class UpgradeInfo
        {
            public string strDownUrl = "";
            public string strFileName = "";
            public string strHash = "";
            public string strPath = "";
            public string strZipFileName = "";
            public string strZipHash = "";
        }

        /// <summary>
        /// Signature of UpdateEvent. The args carry the event type, an optional message and the
        /// progress counts.
        /// </summary>
        public delegate void UpdateEventHander(object sender, UpdateEventArgs args);
    }
}

/*
 * Two typed collections hold ChannelCollection and Item objects, and RssFileManage moves RSS news
 * between a local folder tree under StaticCheckClass.LocalNewsDic and the device reached through
 * StaticCheckClass.ndMobile. Both trees are walked as news root, channel folders, railing folders
 * holding news files, and an image subfolder inside each railing. DeleteOldNew and UploadNews each
 * first set the shared cutoff dtLevel from oldDays, and IsFileOutTime compares the timestamp
 * embedded in a file name against it, so uploading skips exactly what deletion would remove.
 * Deletion runs on a background thread and reports through DeleteProgress and DeleteFinish;
 * uploading runs on the caller's thread and reports through UploadProgress and UploadFinish.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Collections;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using System.Threading;
namespace PriviZo.Functions.RssNews.RssUtility
{
    #region ==========类 Sites==========

    /// <summary>
    /// Sites
    /// </summary>
    public class Sites : System.Collections.CollectionBase
    {

        public Sites()
        {

        }


        #region 方法列表

        /// <summary>
        /// 获取 Channel 列表
        /// </summary>
        public ChannelCollection this[int index]
        {
            // The cast throws InvalidCastException if something other than a ChannelCollection was
            // stored through the untyped IList view of CollectionBase.
            get { return (ChannelCollection)List[index]; }
            set { List[index] = value; }
        }

        /// <summary>
        /// 添加 Channel 列表
        /// </summary>
        public int Add(ChannelCollection channelcollection)
        {
            // Returns the zero-based position at which the list was appended.
            return List.Add(channelcollection);
        }

        /// <summary>
        /// 移除 Channel 列表
        /// </summary>
        public void Remove(ChannelCollection channelcollection)
        {
            // CollectionBase throws ArgumentException when the given list is not present.
            List.Remove(channelcollection);
        }


        #endregion
    }
    #endregion 

    #region ==========类 Item==========

    /// <summary>
    /// Item列表
    /// </summary>
    public class ItemCollection : System.Collections.CollectionBase
    {
        public ItemCollection()
        {

        }

        #region 方法列表

        /// <summary>
        /// 获取Item列表
        /// </summary>
        public Item this[int index]
        {
            // Same typed wrapper as Sites, but over Item; a wrong type stored through IList
            // surfaces here as an InvalidCastException.
            get { return (Item)List[index]; }
            set { List[index] = value; }
        }

        /// <summary>
        /// 添加Item列表
        /// </summary>
        public int Add(Item item)
        {
            // Returns the index of the new entry.
            return List.Add(item);
        }

        #endregion

    }
    #endregion

    #region Rss文件管理器
    /// <summary>
    /// Rss文件管理器
    /// </summary>
    public class RssFileManage
    {
       
        /// <summary>
        /// Holds only the most recently started deletion thread; each DeleteOldNew call replaces it
        /// without waiting for the previous one.
        /// </summary>
        private Thread thread;

        #region 定义删除过时新闻的事件和代表

        /// <summary>
        /// 删除过时的新闻
        /// </summary>
        /// <param name="channel">删除的频道</param>
        /// <param name="file">删除的文件</param>
        public delegate void DeleteProgressHandler(string channel, string file);

        /// <summary>
        /// 删除过时的新闻
        /// </summary>
        public event DeleteProgressHandler DeleteProgress;

        /// <summary>
        /// 完成删除新闻
        /// </summary>
        public delegate void DeleteFinishHandler();

        /// <summary>
        /// 完成删除新闻
        /// </summary>
        public event DeleteFinishHandler DeleteFinish;


        #endregion

        /// <summary>
        /// 删除多少天前的新闻
        /// </summary>
        public int oldDays =10;//10天前的新闻

        /// <summary>
        /// Cutoff shared by deletion, uploading and IsFileOutTime; a file whose name time is
        /// earlier than this counts as out of date. The fixed initial value is overwritten at the
        /// start of both DeleteOldNew and UploadNews.
        /// </summary>
        private DateTime dtLevel = new DateTime(1984, 4, 20);

        /// <summary>
        /// Returns at once; the work happens in DeleteOldNews on a background thread, so it will
        /// not keep the process alive on exit.
        /// </summary>
        public void DeleteOldNew()
        {
            // With oldDays = 10, the cutoff becomes the current moment minus ten days, including
            // the current time of day.
            dtLevel = DateTime.Now.Subtract(new TimeSpan(oldDays, 0, 0, 0));
            thread = new Thread(new ThreadStart(DeleteOldNews));
            thread.IsBackground = true;
            thread.Start();
        }


        /// <summary>
        /// Walks root, channel, railing on the device, deleting out-of-date news files and images;
        /// IsConnected is rechecked before each device step so a lost connection skips the
        /// remaining work.
        /// </summary>
        private void DeleteOldNews()
        {
            // Event handlers run on this worker thread; turning the cross-thread check off stops
            // WinForms from throwing when those handlers touch controls.
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = false;
            #region 删除数据库中的新闻
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                // The database clean-up and its upload to the device happen before any file is
                // examined, and only while connected.
                StaticCheckClass.rssDb.DeleteOverTimeRss(dtLevel);
                StaticCheckClass.rssDb.UploadDb();
                // With no news folder on the device there is nothing to walk, so completion is
                // reported right away.
                if (!StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath))//不存在目录
                {
                    if (DeleteFinish != null)
                    {
                        DeleteFinish();
                    }
                    return;
                }
            }
            else
            {
                // Disconnected at the start: returns without raising DeleteFinish.
                return;
            }
            #endregion
          
          if(StaticCheckClass.ndMobile.IsConnected)
          {
            string[] channelDirs = StaticCheckClass.ndMobile.GetDirectories(StaticCheckClass.iPhoneNewsPath);
            
            foreach (string channelDir in channelDirs)
            {
                if (StaticCheckClass.ndMobile.IsConnected)
                {
                    // Directory names come back bare, so full paths are rebuilt by joining root,
                    // channel and railing with slashes.
                    string[] railingDirs = StaticCheckClass.ndMobile.GetDirectories(StaticCheckClass.iPhoneNewsPath + channelDir + "/");

                    foreach (string railingDir in railingDirs)
                    {
                        if (StaticCheckClass.ndMobile.IsConnected)
                        {
                            string[] files = StaticCheckClass.ndMobile.GetFiles(
                                    StaticCheckClass.iPhoneNewsPath + channelDir + "/" + railingDir + "/");
                            //是否可以删除该文件夹
                            bool blnCanDel = true;

                            // Only .txt and .html names are judged; other files neither get
                            // deleted here nor stop the folder from being removed.
                            foreach (string file in files)
                            {
                                //只检查扩展名为txt ，html的文件
                                if (file.Trim().ToLower().EndsWith(".txt") || file.Trim().ToLower().EndsWith(".html"))
                                {
                                    // Uses the bare file name, so the timestamp must be in the
                                    // name itself.
                                    if (IsFileOutTime(file))
                                    {
                                        #region 删除文件
                                        if (StaticCheckClass.ndMobile.IsConnected)
                                        {
                                            StaticCheckClass.ndMobile.DeleteFile(StaticCheckClass.iPhoneNewsPath + channelDir + "/" +
                                                        railingDir + "/" + file);
                                            if (this.DeleteProgress != null)
                                            {
                                                // The railing folder name is passed as the channel
                                                // argument.
                                                this.DeleteProgress(railingDir, file);
                                            }
                                        }
                                        #endregion
                                    }
                                    else//只要有未删除的文件，就不能删除文件夹
                                    {
                                        blnCanDel = false;
                                    }
                                }

                            }
                            // The railing folder is removed recursively when every .txt/.html file
                            // in it was out of date, including when it had none at all.
                            if (blnCanDel)//删除文件夹
                            {
                                if (StaticCheckClass.ndMobile.IsConnected)
                                {
                                    StaticCheckClass.ndMobile.DeleteDirectory(StaticCheckClass.iPhoneNewsPath + channelDir + "/" + railingDir, true);
                                }

                            }

                            // Images under NdImages are judged by the same name timestamp, limited
                            // to .jpg and .png; no progress event is raised for them.
                            if (StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath + channelDir +
                            "/" + railingDir + "/NdImages/"))
                            {
                                //删除文件夹中的图片文件
                                string[] imageFiles = StaticCheckClass.ndMobile.GetFiles(StaticCheckClass.iPhoneNewsPath + channelDir +
                            "/" + railingDir + "/NdImages/");
                                foreach (string f in imageFiles)
                                {
                                    if (f.Trim().ToLower().EndsWith(".jpg") || f.Trim().ToLower().EndsWith(".png"))
                                    {
                                        if (IsFileOutTime(f))
                                        {
                                            #region 删除文件
                                            StaticCheckClass.ndMobile.DeleteFile(StaticCheckClass.iPhoneNewsPath + channelDir + "/" +
                                                        railingDir + "/NdImages/" + f);
                                            #endregion
                                        }
                                    }

                                }

                            }
                        }
                    }
                }
            }
        }
            // Raised after the whole walk, including when the connection dropped midway and later
            // steps were skipped.
            if (DeleteFinish != null)
            {
                DeleteFinish();
            }
        }

        /// <summary>
        /// 指定文件是否已经过期了
        /// </summary>
        /// <param name="fileName">文件在Pocket Pc上的路径（包括文件名）</param>
        /// <returns></returns>
        private bool IsFileOutTime(string fileName)
        {
            // Any name ending in xml counts as out of date, so such files are never uploaded.
            if (fileName.ToLower().EndsWith("xml"))
            {
                return true;
            }
            DateTime dt;
            try
            {
                // Takes the text between the last '(' and the last ')' and turns underscores into
                // colons; for example "a(10_30).txt" gives "10:30", which DateTime.Parse reads as
                // today at 10:30.
                string strTime = fileName.Substring(fileName.LastIndexOf('(') + 1, fileName.LastIndexOf(')') - fileName.LastIndexOf('(') - 1).Replace('_', ':');
                dt = DateTime.Parse(strTime);
            }
            catch
            {
                // A name without parentheses gives a negative Substring length and an unparsable
                // name fails in Parse; both land here with a fixed early date, so such files are
                // treated as out of date.
                dt = new DateTime(1984, 4, 20);
            }
            // Strictly earlier than the cutoff is out of date; a timestamp equal to dtLevel is
            // kept.
            if (dtLevel > dt)
            {
                return true;
            }
            return false;
        }
        #region  上传新闻
        #region 定义代表

        /// <summary>
        /// 正在上传新闻
        /// </summary>
        /// <param name="channel">正在复制的新闻频道</param>
        /// <param name="file">复制文件名</param>
        /// <param name="currentCount">当前文件数</param>
        /// <param name="totalCount">文件总数</param>
        /// <param name="isImage">是不是图片</param>
        public delegate void UploadProgressHandler(string channel, string file, int currentCount, int totalCount, bool isImage);

        /// <summary>
        /// 完成上传新闻
        /// </summary>
        public delegate void UploadFinishHandler();
        #endregion

        #region 定义事件

        /// <summary>
        /// 正在上传新闻
        /// </summary>
        public event UploadProgressHandler UploadProgress;

        /// <summary>
        /// 上传完成
        /// </summary>
        public event UploadFinishHandler UploadFinish;
        #endregion

        /// <summary>
        /// 上传新闻，并返回上传新闻的条目(新闻频道=新闻标题)
        /// </summary>
        /// <returns></returns>
        public string UploadNews()
        {
            // Recomputed here too, so an upload never copies files that the next deletion pass
            // would remove at once.
            dtLevel = DateTime.Now.Subtract(new TimeSpan(oldDays, 0, 0, 0));
            DirectoryInfo rssnewsDic = new DirectoryInfo(StaticCheckClass.LocalNewsDic);
            if (!rssnewsDic.Exists)
            {
                return string.Empty;
            }
            DirectoryInfo[] rssChannels = rssnewsDic.GetDirectories();
            bool isUpLoaded = false;
            // Report layout: a header line with the localized title and current time, then per
            // channel a long separator and name, then per railing a short separator, the railing
            // name and the indented list of newly copied news titles.
            string strRst = "\r\n===========================================================\r\n";
            string strRailingSeparator = "\r\n--------------------------------------------\r\n";
            string strResult = string.Format(StaticCheckClass.ndResource.Language.GetString("RssLatestNews.UpdateContent")+"( Time: {0} )", DateTime.Now.ToLocalTime());
            string iniFileContent = string.Empty;
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                if (!StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath))//不存在目录
                {
                    // iniFileContent collects every device path created or written in this run,
                    // one per line with a tab and a fixed code, and is handed to Chown at the end.
                    iniFileContent += StaticCheckClass.iPhoneNewsPath + '\t' + "501\r\n";
                }

            }
            else
            {
                return string.Empty;
            }
            // Each local channel folder maps to a same-named folder on the device; a missing
            // channel folder is recorded in iniFileContent but not created by this loop.
            for (int i = 0; i < rssChannels.Length; i++)
            {
                string phoneChannelPath = StaticCheckClass.iPhoneNewsPath + rssChannels[i].Name + "/";
                if (StaticCheckClass.ndMobile.IsConnected)
                {
                    if (!StaticCheckClass.ndMobile.Exists(phoneChannelPath))//不存在目录
                    {
                        iniFileContent += phoneChannelPath + '\t' + "501\r\n";
                    }

                }
                bool channelExistNews = false;
                string strChannel = strRst + StaticCheckClass.ndResource.Language.GetString("RssLatestNews.Channel") + rssChannels[i].Name;//频道

                DirectoryInfo[] railings = rssChannels[i].GetDirectories();

                foreach (DirectoryInfo railing in railings)
                {
                    string strRailings = string.Empty;
                    string phoneRailingPath = phoneChannelPath +
railing.Name + "/";

                    if (StaticCheckClass.ndMobile.IsConnected)
                    {
                        if (!StaticCheckClass.ndMobile.Exists(phoneRailingPath))//不存在目录
                        {
                            // A missing railing folder is created before any file is copied into
                            // it.
                            StaticCheckClass.ndMobile.CreateDirectory(phoneRailingPath);
                            iniFileContent += phoneRailingPath + '\t' + "501\r\n";
                        }

                    }

                    FileInfo[] files = railing.GetFiles();

                    int fileCurrentCount = 0;
                    foreach (FileInfo file in files)
                    {
                        // Any failure on one file is swallowed so the rest of the railing still
                        // uploads; a file that fails is left out of the report.
                        try
                        {
                            // Counts every file in the listing, skipped ones included, so
                            // UploadProgress reports the position in the listing out of
                            // files.Length.
                            fileCurrentCount++;
                            //判断文件是否已经过时
                            if (!IsFileOutTime(file.Name))
                            {
                                if (StaticCheckClass.ndMobile.IsConnected)
                                {
                                    //判断文件是否存在，不存在就复制到掌上电脑上
                                    string iphoneFileName = file.Name;
                                    // Names over 100 characters are cut to the first 70 plus the
                                    // last 30; a 120-character name becomes 100 characters and
                                    // keeps its "(time).ext" ending, so IsFileOutTime can still
                                    // read it on the device.
                                    if (iphoneFileName.Length > 100)
                                    {
                                        iphoneFileName = iphoneFileName.Substring(0, 70) + iphoneFileName.Substring(iphoneFileName.Length - 30);
                                    }
                                    // Existence on the device is checked under the shortened name,
                                    // so a file already copied is not copied or reported again.
                                    if (!StaticCheckClass.ndMobile.Exists(phoneRailingPath + iphoneFileName))
                                    {
                                        // The report shows the name up to its last '('; only names
                                        // that passed IsFileOutTime reach here, so that '(' is
                                        // present.
                                        strRailings += "        " + file.Name.Remove(file.Name.LastIndexOf('(')) + "\r\n";
                                        //复制文件到掌上电脑上
                                        ChangeNewsImagePath(file.FullName);
                                        StaticCheckClass.ndMobile.CopyToPhone(file.FullName, phoneRailingPath + iphoneFileName);
                                        iniFileContent += phoneRailingPath + iphoneFileName + '\t' + "501\r\n";
                                        if (UploadProgress != null)
                                        {
                                            UploadProgress(railing.Name, file.Name, fileCurrentCount, files.Length, false);
                                        }
                                    }
                                }
                            }
                        }
                        catch
                        { }
                        

                    }
                    // A railing enters the report only if at least one news file was copied;
                    // images alone never mark a railing or the run as uploaded.
                    if (strRailings.Trim() != string.Empty)
                    {
                        channelExistNews = true;
                        isUpLoaded = true;
                        strChannel += strRailingSeparator

                                + "    "
                                + StaticCheckClass.ndResource.Language.GetString("RssLatestNews.Railing")
                                + railing.Name
                                + strRailingSeparator
                                + strRailings;
                    }

                    // Every subfolder of a railing is mirrored as an image folder; names are not
                    // shortened here, unlike news files.
                    DirectoryInfo[] imageDics = railing.GetDirectories();
                    foreach (DirectoryInfo imageDic in imageDics)
                    {
                        try
                        {
                            string phoneImageDicPath = phoneRailingPath + imageDic.Name + "/";

                            if (StaticCheckClass.ndMobile.IsConnected)
                            {
                                if (!StaticCheckClass.ndMobile.Exists(phoneImageDicPath))//不存在图片目录
                                {
                                    StaticCheckClass.ndMobile.CreateDirectory(phoneImageDicPath);
                                    iniFileContent += phoneImageDicPath + '\t' + "501\r\n";
                                }

                            }

                            FileInfo[] imageFiles = imageDic.GetFiles();
                            // The shared counter restarts for each image folder so image progress
                            // counts within that folder.
                            fileCurrentCount = 0;
                            foreach (FileInfo imageFile in imageFiles)
                            {
                                fileCurrentCount++;
                                //判断文件是否已经过时
                                if (imageFile.Name.ToLower().EndsWith(".jpg") || imageFile.Name.ToLower().EndsWith(".png"))
                                {
                                    // Images need the same name timestamp as news files; a picture
                                    // without "(time)" in its name is never uploaded.
                                    if (!IsFileOutTime(imageFile.Name))
                                    {
                                        if (StaticCheckClass.ndMobile.IsConnected)
                                        {
                                            //不知道当前文件是否已经过时，每一文件都判断，判断文件是否存在，不存在就复制到掌上电脑上
                                            if (!StaticCheckClass.ndMobile.Exists(phoneImageDicPath + imageFile.Name))
                                            {
                                                //复制文件到掌上电脑上
                                                StaticCheckClass.ndMobile.CopyToPhone(imageFile.FullName, phoneImageDicPath + imageFile.Name);
                                                iniFileContent += phoneImageDicPath + imageFile.Name + '\t' + "501\r\n";
                                                if (UploadProgress != null)
                                                {
                                                    UploadProgress(railing.Name, imageFile.Name, fileCurrentCount, imageFiles.Length, true);
                                                }
                                            }
                                        }
                                    }

                                }
                            }
                        }
                        catch
                        { }
                    }
                }
                if (channelExistNews)
                {
                    strResult += strChannel;

                }
            }
            // Chown is sent only when VersionNumber is at least 113 and something was created or
            // copied.
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                if (StaticCheckClass.ndMobile.VersionNumber >= 113)
                {
                    if (StaticCheckClass.ndMobile.IsConnected && iniFileContent != string.Empty)
                    {
                        bool result = StaticCheckClass.ndMobile.Chown(iniFileContent);
                        if (!result)
                        {
                            // A failed first Chown is tried once more; the second result is not
                            // checked.
                            StaticCheckClass.ndMobile.Chown(iniFileContent);
                        }
                    }
                }
                 
            }
            
                // Returns an empty string when no news file was copied, without raising
                // UploadFinish or touching the device.
                if (!isUpLoaded)
                {
                    return string.Empty;
                }
                else
                {
                    // Raised before the device restart or process kill below.
                    if (UploadFinish != null)
                    {
                        UploadFinish();
                    }
                    if (StaticCheckClass.ndMobile.IsConnected)
                    {
                        // Below VersionNumber 200 the device is restarted; from 200 upward only
                        // the named reader process is stopped.
                        if (StaticCheckClass.ndMobile.VersionNumber < 200)
                        {
                            StaticCheckClass.ndMobile.Restart();
                        }
                        else
                        {
                            StaticCheckClass.ndMobile.KillProcess("PandaReader");
                        }
                    }
                    return strResult;
                }


        }
        #endregion
        #region 修改/删除/下载 配置文件
        /// <summary>
        /// 修改新闻的图片路径
        /// </summary>
        /// <param name="filePath"></param>
        public void ChangeNewsImagePath(string filePath)
        {
            // Below VersionNumber 200 the file is left unchanged.
            if (StaticCheckClass.ndMobile.VersionNumber < 200)
            {
                return;
            }
            string fileContent = string.Empty;
            using (StreamReader sr = new StreamReader(filePath,Encoding.UTF8))
            {
                fileContent = sr.ReadToEnd();
            }
            // Only this one file URL prefix is rewritten; the rewritten text no longer contains
            // it, so running this again on the same file changes nothing.
            fileContent = fileContent.Replace("file:///var/root/Media/EBooks", "file:///var/mobile/Media/EBooks");
            // The whole file is overwritten as UTF-8 with the adjusted text.
            using (StreamWriter sw = new StreamWriter(filePath, false, Encoding.UTF8))
            {
                sw.Write(fileContent);
                sw.Flush();
            }
        }

        /// <summary>
        /// 删除电脑上的新闻
        /// </summary>
        /// <returns></returns>
        public bool DeleteLocalNews()
        {
            // Failures such as locked files are ignored, so the method returns true even when the
            // folder could not be removed.
            try
            {
                if (Directory.Exists(StaticCheckClass.LocalNewsDic))
                {
                    Directory.Delete(StaticCheckClass.LocalNewsDic, true);
                }
            }
            catch
            { }
            return true;
        }
        /// <summary>
        /// 下载RSS新闻的配置文件RssSource.plist
        /// </summary>
        /// <returns></returns>
        public bool DownloadIni()
        {
            // Returns false when disconnected or when RssSource.plist is absent in
            // StaticCheckClass.iPhoneIniPath; otherwise returns whatever DownFromPhone reports.
            if (StaticCheckClass.ndMobile.IsConnected)
            {

                if (StaticCheckClass.ndMobile == null)
                {
                    return false;
                }
                if (StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneIniPath + "RssSource.plist"))//文件存在
                {
                    // Copies the device settings file to StaticCheckClass.LocalIniPath.
                    return StaticCheckClass.ndMobile.DownFromPhone(StaticCheckClass.iPhoneIniPath + "RssSource.plist", StaticCheckClass.LocalIniPath);
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// 从台式机复制Rss Ini文件到掌上电脑上
        /// </summary>
        /// <returns></returns>
        public bool UploadIni()
        {
            // Creates the device settings folder if needed, then copies the local file over
            // RssSource.plist and returns the copy result.
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                if (!StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneIniPath))//不存在目录
                {
                    StaticCheckClass.ndMobile.CreateDirectory(StaticCheckClass.iPhoneIniPath);
                }
                return StaticCheckClass.ndMobile.CopyToPhone(StaticCheckClass.LocalIniPath, StaticCheckClass.iPhoneIniPath + "RssSource.plist");
            }
            else
            {
                return false;
            }

        }
        /// <summary>
        /// 下载自定义的频道数据
        /// </summary>
        /// <returns></returns>
        public bool DownloadUserDefineChannel()
        {
            // Same pattern as DownloadIni, but for UserDefineChannel.plist into
            // StaticCheckClass.LocalUserDefineChannelPath.
            if (StaticCheckClass.ndMobile.IsConnected)
            {

                if (StaticCheckClass.ndMobile == null)
                {
                    return false;
                }
                if (StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist"))//文件存在
                {
                    return StaticCheckClass.ndMobile.DownFromPhone(StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist", StaticCheckClass.LocalUserDefineChannelPath);
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// 上传自定义的频道数据
        /// </summary>
        /// <returns></returns>
        public bool UploadUserDefineChannel()
        {
            // Mirror of UploadIni for UserDefineChannel.plist; false when disconnected.
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                if (!StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneIniPath))//不存在目录
                {
                    StaticCheckClass.ndMobile.CreateDirectory(StaticCheckClass.iPhoneIniPath);
                }
                return StaticCheckClass.ndMobile.CopyToPhone(StaticCheckClass.LocalUserDefineChannelPath, StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist");
            }
            else
            {
                return false;
            }
        }
        #endregion
    }
    #endregion
}

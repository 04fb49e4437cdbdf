/*
 * Downloads news for every checked channel of a Sites tree on a background thread and turns each
 * item into a local HTML file, with optional locally stored images. Each saved item is recorded in
 * StaticCheckClass.rssDb, and progress and a final tally are reported through two events. Download
 * starts LoadRss, which first imports older device news when the device lacks the database and
 * deletes folders of unchecked channels missing from the device's own channel list. It uploads the
 * database once if anything changed, then calls LoadChannel per checked channel; LoadChannel
 * parses a plain RSS feed itself or, for system sites, hands off to LoadNdSourceChannel, which
 * fetches zipped news from a server. The singleNewsName and singleNewsSize fields carry each
 * item's file name and byte size from saveFile and loadImages to the database insert, so two
 * downloads started on one Feed would share them.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using PriviZo.SDK.Utility;
using PriviZo.Functions.ImageEdit;
using System.Xml.Serialization;

namespace PriviZo.Functions.RssNews.RssUtility
{
    /// <summary>
    /// Feed
    /// </summary>
    public class Feed
    {
        /// <summary>
        /// Channel tree walked by LoadRss; it must be set through FullSite before Download, since
        /// LoadRss reads site.Count without a null check.
        /// </summary>
        private Sites site;
        /// <summary>
        /// Raised once at the end of LoadRss with the same Sites object and the counts of channels
        /// for which LoadChannel returned 3, 1 and 2 respectively.
        /// </summary>
        public delegate void FeedReadFinishHandler(Sites sites, int updateCount, int timeOutCount, int noUpdateCount);
        /// <summary>
        /// The last argument selects the kind of progress: LoadRss sends 15 before the old-news
        /// import, 16 before deleting an unchecked channel and 1 before each checked channel;
        /// LoadChannel sends 3 per saved item and LoadNdSourceChannel 2 per processed line. Empty
        /// strings and zeros fill the arguments a kind does not use.
        /// </summary>
        public delegate void FeedReadProgressHandler(string siteName, string channelName, int currentCount, int totalCount,
            string subTitle,int subCount,int subTotalCount, int type);
        private FeedReadFinishHandler readFinish;
        private FeedReadProgressHandler readProgress;
        /// <summary>
        /// Set by Download and read by ThreadAbort; each Download call replaces it, so ThreadAbort
        /// reaches only the most recently started thread.
        /// </summary>
        private Thread thread; //进度线程
        /// <summary>
        /// Relative "site/channel/file.html" name of the item being saved, set by saveFile and read
        /// right after by the InsertRss call in LoadChannel.
        /// </summary>
        private string singleNewsName = string.Empty;
        /// <summary>
        /// Bytes written for the current item, the HTML file plus every image loadImages stores for
        /// it, summed by saveFile and loadImages.
        /// </summary>
        private int singleNewsSize = 0;

        public Feed()
        { }

        public Sites FullSite
        {
            get
            {
                return site;
            }
            set
            {
                this.site = value;
            }
        }

        /// <summary>
        /// The events wrap the private delegate fields so LoadRss can test them for null and invoke
        /// them directly on the worker thread.
        /// </summary>
        public event FeedReadFinishHandler ReadFinish
        {
            add
            {
                readFinish += value;
            }
            remove
            {
                readFinish -= value;
            }
        }
        public event FeedReadProgressHandler ReadProgress
        {
            add
            {
                readProgress += value;
            }
            remove
            {
                readProgress -= value;
            }
        }

        /// <summary>
        /// 开始下载
        /// </summary>
        public void Download()
        {
            // A background thread does not keep the process alive after the UI closes; results
            // come back only through the events, which run on this thread.
            thread = new Thread(new ThreadStart(LoadRss));
            thread.IsBackground = true;
            thread.Start();
        }
        /// <summary>
        /// RSS下载
        /// </summary>
        private void LoadRss()
        {
            // Turns off the WinForms cross-thread check for the whole process, so progress and
            // finish handlers running on this worker thread can touch controls without an
            // exception.
            Control.CheckForIllegalCrossThreadCalls = false;
            //先加载casual1中的新闻
            bool isUpdateDb = false;

            // The old-news import runs only when the device is connected, its news folder exists
            // and the database file is not on it yet; it rebuilds rows from the .html files
            // already in the device's news folders.
            if (StaticCheckClass.ndMobile.IsConnected &&
                StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath) &&
                !StaticCheckClass.ndMobile.Exists(StaticCheckClass.rssDb.rssDBOnPhone))
            {
                if (readProgress != null)
                {
                    //加载casual1中的新闻-新建证券报数据库
                    readProgress(string.Empty, string.Empty, 0, 0, string.Empty, 0, 0, 15);
                }
                OldNewsManage oldnews = new OldNewsManage();
                // isUpdateDb gathers whether rssDb changed during the import or the deletions
                // below, so the database is uploaded once after both steps.
                if (oldnews.InsertOldNews()) isUpdateDb = true;
            }

            //第一步 检测排除casual
            Dictionary<string, Channel> channelDic = this.ChannelIsCheckOniPhone();
            // totalCount counts checked channels in this first pass so each report of the second
            // pass can show current of total.
            int totalCount = 0;
            for (int i = 0; i < site.Count; i++)
            {
                for (int j = 0; j < site[i].Count; j++)
                {
                    //先找到要下载的频道
                    if (site[i][j].IsChecked)
                    {
                        totalCount = totalCount + 1; 
                    }
                    else if (StaticCheckClass.isDeleteUncheck && 
                        StaticCheckClass.ndMobile.IsConnected &&
                        !channelDic.ContainsKey(site[i][j].Link.Trim()))
                    {
                        // An unchecked channel is removed only when deleting unchecked channels is
                        // on, the device is connected and the channel's trimmed link is not a key
                        // read from the device's channel list; its folder is iPhoneNewsPath + site
                        // + "/" + channel title + "/".
                        if (StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath + site[i].Site + "/" + site[i][j].Title + "/"))
                        {
                            if (readProgress != null)
                            {
                                //通知界面
                                readProgress(site[i].Site, site[i][j].Title, 0, 0, string.Empty, 0, 0, 16);
                            }
                            StaticCheckClass.ndMobile.DeleteDirectory(StaticCheckClass.iPhoneNewsPath + site[i].Site + "/" + site[i][j].Title + "/", true);
                            // Rows are deleted by channel title, the same title LoadChannel passes
                            // to InsertRss.
                            StaticCheckClass.rssDb.DeleteByChannelTitle(site[i][j].Title);
                            isUpdateDb = true;
                        }
                    }//else
                }//for j
            }//for i
            if (isUpdateDb) StaticCheckClass.rssDb.UploadDb();

            //下载生成html
            int updateSuccCount = 0;
            int timeOutCount = 0;
            int haveNoNewsCount = 0;

            // currentChannelCount is zero-based, so the first checked channel reports 0 of
            // totalCount.
            int currentChannelCount = 0;
            for (int i = 0; i < site.Count; i++)
            {
                for (int j = 0; j < site[i].Count; j++)
                {
                    //先找到要下载的频道
                    if (site[i][j].IsChecked)
                    {
                        if (readProgress != null)
                        {
                            //通知界面
                            readProgress(site[i].Site, site[i][j].Title, currentChannelCount, totalCount, string.Empty, 0, 0, 1);
                        }
                        int loadResult = LoadChannel(site[i].Site, site[i][j], site[i].IsSystem, currentChannelCount, totalCount);
                        // Any return value other than 1, 2 or 3 is not counted in any tally.
                        switch (loadResult)
                        {
                            case 1: timeOutCount = timeOutCount + 1; break;
                            case 2: haveNoNewsCount = haveNoNewsCount + 1; break;
                            case 3: updateSuccCount = updateSuccCount + 1; break;
                        }
                        currentChannelCount = currentChannelCount + 1;
                    }
                }//for j
            }//for i

            // Raised even when no channel was checked, with all three counts zero.
            if (readFinish != null)
            {
                //数据层通知刷新界面
                readFinish(site, updateSuccCount, timeOutCount, haveNoNewsCount);
            }
        }

        private int LoadChannel(string siteName, Channel channel, bool isSystemDefine,int currentCount ,int totalCount)
        {
            // System sites go to LoadNdSourceChannel; past this point isSystemDefine is always
            // false, so the later !isSystemDefine branch always runs handleHtml.
            if (isSystemDefine)
            {
                return LoadNdSourceChannel(siteName, channel, isSystemDefine, currentCount, totalCount);
            }
            HttpWebResponse response = null;
            try
            {
                XmlDocument doc = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities named in the
                // feed.
                doc.XmlResolver = null;

                //创建url请求
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(channel.Link);
                // The 8000 ms limit covers getting the response; a timeout throws and ends in the
                // catch that returns 1.
                request.Timeout = 8000;
                request.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1; SV1; .NET CLR 2.0.40607; .NET CLR 1.1.4322)";

                //获取response
                response = (HttpWebResponse)request.GetResponse();

                DateTime responseModified = response.LastModified;
                DateTime lastModified;

                using (Stream stream = response.GetResponseStream())
                {
                    // A ContentType of "text/xml; charset=gbk" yields "GBK" and is decoded as
                    // GB2312; any other or missing charset leaves XmlDocument to detect the
                    // encoding from the stream.
                    string charset = GetCharset(response.ContentType ?? string.Empty).ToUpper();
                    if (charset == "GBK" || charset == "GB2312")
                    {
                        StreamReader streamReader = new StreamReader(stream, Encoding.GetEncoding("GB2312"));
                        doc.Load(streamReader);
                    }
                    else
                    {
                        doc.Load(stream);
                    }
                    #region 取频道最后更新时间
                    try
                    {
                        // lastModified is the channel pubDate when present and parseable;
                        // otherwise it is the response's Last-Modified, replaced by the current
                        // time when that lies in the future.
                        if (doc.DocumentElement["channel"].SelectSingleNode("pubDate") != null)
                        {
                            string pubDate = doc.DocumentElement["channel"].SelectSingleNode("pubDate").InnerText;
                            //去掉(GMT)
                            string strDate = pubDate;
                            // "GMT" is cut out: "10:00:00 GMT +0800" keeps the prefix "10:00:00"
                            // and appends the text from the space after GMT, trimmed, giving
                            // "10:00:00+0800"; with no later space only the prefix stays, and
                            // "GMT" at position 0 is left in place.
                            int tempInt = pubDate.ToLower().IndexOf("gmt");
                            if (tempInt > 0)
                            {
                                strDate = pubDate.Substring(0, tempInt).TrimEnd();
                                tempInt = pubDate.IndexOf(" ", tempInt);
                                if (tempInt > 0)
                                {
                                    strDate = strDate + pubDate.Substring(tempInt).TrimStart();
                                }
                            }
                            // Convert.ToDateTime throws on text it cannot parse, which sends
                            // control to the same fallback as a missing pubDate.
                            lastModified = Convert.ToDateTime(strDate);
                        }
                        //判断如果响应的修改时间高于当前日期则返回当前日期
                        else if (DateTime.Now > responseModified)
                        {
                            lastModified = responseModified;
                        }
                        else
                        {
                            lastModified = DateTime.Now;
                        }
                    }
                    catch
                    {
                        if (DateTime.Now > responseModified)
                        {
                            lastModified = responseModified;
                        }
                        else
                        {
                            lastModified = DateTime.Now;
                        }
                    }
                    #endregion
                    bool isUpdate = false;//标志是否保存新闻成功

                    //解析xml
                    XmlNodeList itemNodes = doc.DocumentElement["channel"].SelectNodes("item");

                    // elementCount counts every item node, including those skipped below, so the
                    // per-item total can exceed the number actually saved.
                    int elementCount = itemNodes.Count;
                    int currentItemCount = 0;
                    foreach (XmlNode n in itemNodes)
                    {
                        try
                        {
                            // Cleared before every item so a skipped item cannot leave its name or
                            // size for the next insert.
                            singleNewsName = string.Empty;
                            singleNewsSize = 0;
                            Item item = new Item();
                            // Single quotes are doubled in title, link and description, and the
                            // title is cut to 50 characters after that doubling.
                            item.Title = n.SelectSingleNode("title").InnerText.Replace("'", "''");
                            if (item.Title.Length > 50)
                            {
                                item.Title = item.Title.Substring(0, 50);
                            }
                            item.Link = n.SelectSingleNode("link").InnerText.Replace("'", "''");
                            // A missing description or pubDate element throws on InnerText and
                            // falls back to an empty description or the channel's lastModified
                            // short date; a missing title or link throws to the per-item catch and
                            // drops the item.
                            try
                            {
                                item.Description = n.SelectSingleNode("description").InnerText.Replace("'", "''");
                            }
                            catch
                            {
                                item.Description = string.Empty;
                            }
                            try
                            {
                                item.PubDate = n.SelectSingleNode("pubDate").InnerText;
                            }
                            catch
                            {
                                item.PubDate = lastModified.ToShortDateString();
                            }
                            // A deleteDates of 0 keeps items of any age; with 7, an item dated
                            // more than 7 days before now is skipped. A pubDate that
                            // DateTime.Parse rejects throws and the item is dropped.
                            if (StaticCheckClass.deleteDates != 0)
                            {
                                if (DateTime.Now.Subtract(new TimeSpan(StaticCheckClass.deleteDates, 0, 0, 0))
                                    > DateTime.Parse(item.PubDate))
                                {
                                    continue;
                                }
                            }
                            //如果连接NC，则判断是否存在
                            if (StaticCheckClass.ndMobile.IsConnected)
                            {
                                // The name matches the one saveFile writes, title + "(" + pubDate
                                // with ':' as '_' + ").html", so an item already on the device is
                                // skipped; IsNewsExists also catches midnight-stamped copies from
                                // earlier days.
                                string fileName = Common.GetLegalWinName(item.Title + "(" + (item.PubDate.Replace(':', '_')) + ")" + ".html");
                                if (StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath + siteName + "/" + channel.Title + "/" + fileName)
                                    || this.IsNewsExists(StaticCheckClass.iPhoneNewsPath + siteName + "/" + channel.Title + "/", fileName))
                                {
                                    continue;
                                }
                            }
                            //加载文章
                            string cntString = string.Empty;
                            if (!isSystemDefine)
                            {
                                cntString = handleHtml(item.Description);
                            }

                            // Content left empty or whitespace-only after cleanup skips the item
                            // before anything is written.
                            if (cntString.Trim(new char[] { ' ', '\r', '\f', '\n', '\t', '\v' }) == string.Empty)
                            {
                                continue;
                            }

                            //把item加到channel
                            channel.Items.Add(item);
                            // The item was added to channel.Items before saving, so it stays in
                            // the list even when saveFile fails and the rest of the item is
                            // skipped.
                            if (!saveFile(item.PubDate, item.Link, channel, item.Title, cntString, siteName, channel.Title, isSystemDefine)) continue;
                            isUpdate = true;
                            //每下载1条新闻通知界面刷新进度
                            if (readProgress != null)
                            {
                                // currentItemCount rises only for saved items, so the sub-progress
                                // counts 1, 2, … against elementCount.
                                readProgress(siteName, channel.Title, currentCount, totalCount, item.Title, ++currentItemCount, elementCount, 3);
                            }

                            // The stored summary is the raw description with tags, tabs and &nbsp;
                            // removed, cut to 200 characters plus "..." when longer.
                            string strNewsDescription = RemoveHtmlTag(item.Description);
                            if (strNewsDescription.Length > 200)
                            {
                                strNewsDescription = strNewsDescription.Substring(0, 200) + "...";
                            }
                            StaticCheckClass.rssDb.InsertRss(item.Title,strNewsDescription,
                                singleNewsName, System.DateTime.Parse(item.PubDate), channel.Title,
                                siteName, singleNewsSize, string.Empty);
                        }
                        catch { }
                    }
                    // Set on the 2 and 3 outcomes but not when an exception returns 1.
                    channel.LastModified = lastModified;
                    if (isUpdate) return 3;//成功
                    return 2;//无新更新

                }
            }
            catch
            {
                // Any exception, not only a timeout, gives 1, including HTTP errors and malformed
                // XML.
                return 1;
                //超时1                
            }
            finally
            {
                if (response != null)
                {
                    response.Close();
                }
            }
        }

        /// <summary>
        /// 新闻是否下载过
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private bool IsNewsExists(string filePath, string fileName)
        {
            // Only names whose time part is midnight ("00_00_00") are checked further; any other
            // name returns false and is left to the exact-name check in LoadChannel. The date is
            // read between the last '(' and the last ')' with '_' turned back into ':', and an
            // unreadable date returns true so the item is skipped.
            if (!fileName.EndsWith("00_00_00).html")) return false;
            DateTime dateTime;
            string dt;
            try
            {
                dt = fileName.Substring(fileName.LastIndexOf('(') + 1, fileName.LastIndexOf(')') - fileName.LastIndexOf('(') - 1).Replace('_', ':');
                dateTime = DateTime.Parse(dt);
            }
            catch
            {
                return true;
            }
            
            // While connected, it looks for the same title prefix stamped at midnight on each of
            // the 10 previous days, formatted "yyyy-MM-dd HH:mm:ss" with ':' as '_'; the first hit
            // returns true and no hit returns false.
            if (StaticCheckClass.ndMobile.IsConnected)
            {
                string mFileName = fileName.Substring(0, fileName.LastIndexOf('(') + 1);
                DateTime tmpTime;
                for (int i = 1; i <= 10; i++)
                {
                    tmpTime = dateTime.Subtract(new TimeSpan(i, 0, 0, 0));
                    if (StaticCheckClass.ndMobile.Exists(filePath + mFileName + tmpTime.ToString("yyyy-MM-dd HH:mm:ss").Replace(":", "_") + ").html"))
                    {
                        return true;
                    }//if
                }//for
                return false;
            }//if
            // Without a connection it returns true; LoadChannel calls it only while connected.
            return true;
        }

        /// <summary>
        /// 从服务器下载新闻并保存到本地
        /// </summary>
        /// <param name="channel"></param>
        /// <param name="currentCount"></param>
        /// <param name="totalCount"></param>
        /// <returns></returns>
        private int LoadNdSourceChannel(string siteName, Channel channel, bool isSystemDefine, int currentCount, int totalCount)
        {
            // hsID stays empty, so the second field of the request string is empty.
            string hsID = string.Empty;
            string nid = "1*{0}*{1}*280*{2}*{3}";
            // The request string joins, with '*' separators, fixed fields, the device serial,
            // hsID, the channel ID and the channel's LastModified text, and is passed through
            // SecurityHelper.UrlIncrypt before going into the query.
            nid = string.Format(nid, StaticCheckClass.ndMobile.Serial, hsID, channel.ID,
                channel.LastModified.ToString());
            string stringUrl = @"http://news.example/rss/LoadChannel.aspx?info=" + new SecurityHelper().UrlIncrypt(nid);
            string str = string.Empty;
            HttpWebResponse response = null;
            try
            {
                //创建url请求
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(stringUrl);
                // A 3000 ms limit; any failure, including a bad status, returns 1 as in
                // LoadChannel.
                request.Timeout = 3000;
                request.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1; SV1; .NET CLR 2.0.40607; .NET CLR 1.1.4322)";

                //获取response
                response = (HttpWebResponse)request.GetResponse();

                Stream stream = response.GetResponseStream();
                StreamReader streamReader = new StreamReader(stream, Encoding.UTF8);
                str = streamReader.ReadToEnd();
                streamReader.Close();
                stream.Close();
            }
            catch
            {
                return 1;
                //超时1                
            }
            finally
            {
                if (response != null)
                {
                    response.Close();
                }
            }
            // A reply shorter than 5 characters after trimming means no news: LastModified moves
            // to now and 2 is returned.
            if (str.Trim().Length < 5)
            {
                channel.LastModified = DateTime.Now;
                return 2;
            }
            int loadCount = 80;//应该和服务一致
            string[] lines = str.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            if (lines.Length < loadCount) loadCount = lines.Length;
            int skipInt = lines.Length - loadCount;
            for (int i = skipInt; i < lines.Length; i++)
            {
                try
                {
                    string[] infoStrs = lines[i].Split('`');
                    // A line must split on '`' into exactly 5 fields; field 4 is the URL of a zip
                    // that is downloaded and unzipped into LocalNewsDic\site\channel\. Other lines
                    // are skipped but still move LastModified.
                    if (infoStrs.Length == 5)
                    {
                        PriviZo.SDK.Utility.Http http = new PriviZo.SDK.Utility.Http();
                        string strZipFullPath = http.DownLoadFile(infoStrs[4], false, false);
                        if (strZipFullPath.Length > 0)
                        {
                            PriviZo.SDK.Utility.Common2.unzip(strZipFullPath,
                                StaticCheckClass.LocalNewsDic + siteName + "\\" + channel.Title + "\\");
                        }//if (strZipFullPath.Length > 0)
                        // The unzipped NewsInfo.xml lists the news in the zip; each entry goes
                        // into rssDb with the path "site/channel/" + its FileFullPath.
                        string newsInfoPath = StaticCheckClass.LocalNewsDic + siteName + "\\" + channel.Title + "\\" + "NewsInfo.xml";
                        if (File.Exists(newsInfoPath))
                        {
                            NewsInfoCollection newsInfos = ObjectSerializable.loadNewsInfo(newsInfoPath);
                            if (newsInfos != null)
                            {
                                bool isOldSuccInsert = false;
                                while(true)
                                {
                                    int insertNum = 0;
                                    foreach (NewsInfo newsInfo in newsInfos)
                                    {
                                        if (StaticCheckClass.rssDb.InsertRss(newsInfo.Title, newsInfo.Summary,
                                            siteName + "/" + channel.Title + "/" + newsInfo.FileFullPath, newsInfo.UpdateDate,
                                            newsInfo.NewsType, newsInfo.Source, newsInfo.FileSize, newsInfo.Keyword))
                                        {
                                            insertNum++;
                                        }
                                    }//foreach
                                    //0条，且老库未插入成功，则插入老库进行修复，然后重新插入一遍新闻
                                    if (!isOldSuccInsert && newsInfos.Count > 0 && insertNum == 0)
                                    {
                                        StaticCheckClass.rssDb.Reload(true);
                                        OldNewsManage oldnews = new OldNewsManage();
                                        oldnews.InsertOldNews();
                                        isOldSuccInsert = true;
                                    }//if
                                    else
                                    {
                                        break;
                                    }//else
                                }//while
                            }//if
                            // Deleted after use so the next line's zip supplies its own
                            // NewsInfo.xml instead of this one being inserted again.
                            File.Delete(newsInfoPath);
                        }//if
                        if (readProgress != null)
                        {
                            // The sub-title is field 4 from its last '/' inclusive, and the index
                            // counts from 0 at skipInt against loadCount.
                            readProgress(siteName, channel.Title, currentCount, totalCount, infoStrs[4].Substring(infoStrs[4].LastIndexOf('/')),
                                i - skipInt, loadCount, 2);
                        }
                    }//if
                    // Set after every line inside the try, so the value sent on the next request
                    // is the time the last line was attempted.
                    channel.LastModified = DateTime.Now;
                }
                catch { }
            }//for (int i = skipInt; i < lines.Length; i++)
            // 3 is returned whenever the reply had at least 5 characters, even if no line inserted
            // anything.
            return 3;
        }

        /// <summary>
        /// 获取HTML中的内容
        /// </summary>
        /// <returns></returns>
        private string handleHtml(string strPage)
        {

            // Applied in order: script blocks and style blocks are removed with their content,
            // then each style=" and the value characters after it up to the first whitespace, '/',
            // '>' or '"'.
            Regex re = new Regex(@"<script[\s\S]+?</script *>",
                RegexOptions.IgnoreCase | RegexOptions.Multiline);
            strPage = re.Replace(strPage, "");

            re = new Regex(@"<style[\s\S]+?</style *>",
                RegexOptions.IgnoreCase | RegexOptions.Multiline);
            strPage = re.Replace(strPage, "");

            re = new Regex(@"style\s*=\s*""[^\s///>""]*",
                RegexOptions.IgnoreCase | RegexOptions.Multiline);
            strPage = re.Replace(strPage, "");
            // With image loading off, each '<' followed by i or '|' up to a later '>' is removed,
            // which takes out img tags and other tags beginning with i.
            if (!StaticCheckClass.isLoadImage)
            {
                re = new Regex(@"<[i|I].+?>",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);
                strPage = re.Replace(strPage, "");
            }
            // width= and the following run of characters that are not letters, '/' or '>' become
            // one space, so width="600" height= becomes " height="; afterwards CRLF pairs are
            // removed while lone line feeds remain.
            re = new Regex(@"width\s*=[^a-z///>]*",
                RegexOptions.IgnoreCase | RegexOptions.Multiline);
            strPage = re.Replace(strPage, " ");

            strPage = strPage.Replace("\r\n", "");


            return strPage;
        }

        /// <summary>
        /// 输入文件数据
        /// </summary>
        private bool saveFile(string pubDate, string link, Channel channel, string title, string content, string siteName, string channelName, bool isSystemDefine)
        {
            // The stamp "(" + pubDate with ':' as '_' + ")" is the same one LoadChannel and
            // IsNewsExists build for their existence checks.
            try
            {
                string dateString = "(" + (pubDate.Replace(':', '_')) + ")";
                string channelPath = StaticCheckClass.LocalNewsDic + siteName + "\\" + channelName + "\\";

                // Images are stored first so their bytes are already in singleNewsSize when the
                // HTML size is added.
                if (StaticCheckClass.isLoadImage)
                {
                    content = loadImages(content, dateString, channelPath, siteName, channelName, channel);
                }

                // The '/'-separated relative name goes to rssDb, while filePath is the local
                // backslash path under LocalNewsDic.
                singleNewsName = siteName + "/" + channelName + "/" + Common.GetLegalWinName(title + dateString + ".html");
                string filePath = channelPath + Common.GetLegalWinName(title + dateString + ".html");
                // The page holds the title and raw pubDate as a heading, the cleaned content and
                // the item link; it is written as UTF-8, overwriting any earlier file of that
                // name.
                string cont = "<html><head><title></title></head><body><table><br /><h4>"
                    + title + "(" + pubDate + ")</h4>" + content;
                cont = cont + "<br /><br />URL:  " + link + "<br /></table></body></html>";
                FileInfo fi = new FileInfo(filePath);
                DirectoryInfo di = fi.Directory;
                if (!di.Exists)
                {
                    di.Create();
                }
                using (StreamWriter sw = new StreamWriter(filePath, false, Encoding.UTF8))
                {
                    sw.Write(cont);
                    sw.Flush();
                    singleNewsSize += (int)new FileInfo(filePath).Length;

                    return true;
                }
            }
            catch
            {
                // Any exception returns false, and LoadChannel then skips the database insert for
                // the item.
                return false;
            }
        }
        private string RelativePathConvert(Channel channel, string relativePath)
        {
            // The base is the channel link up to, not including, its last '/'; the text between
            // the first and last double quote after "src=" is appended with no separator added, so
            // a src of "/img/a.jpg" gives base + "/img/a.jpg". Empty is returned when the link is
            // empty, there is no "src=", or fewer than two double quotes follow it, as with a
            // single-quoted src.
            if (string.IsNullOrEmpty(channel.Link)) return string.Empty;
            string basePath = channel.Link.Substring(0, channel.Link.LastIndexOf('/'));
            int srcIndex = relativePath.ToLower().IndexOf("src=");
            if (srcIndex < 0) return string.Empty;
            string subString = relativePath.Substring(srcIndex);
            int firstIndex = subString.IndexOf('"');
            int nextIndex = subString.LastIndexOf('"');
            if (nextIndex <= firstIndex) return string.Empty;
            int length = nextIndex - firstIndex - 1;
            subString = subString.Substring(firstIndex + 1, length);

            return basePath + subString;
        }

        /// <summary>
        /// 把content中的img置为ipod的相对路径
        /// </summary>
        /// <returns></returns>
        private string loadImages(string content, string dateString, string channelPath, string siteName, string channelName,Channel channel)
        {
            Regex re = new Regex(@"(\<img(.[^\<]*)?()\>)",
                RegexOptions.IgnoreCase | RegexOptions.Multiline);
            MatchCollection match = re.Matches(content);
            foreach (Match m in match)
            {
                string path = m.ToString();
                re = new Regex(@"[a-zA-z|""]+://[^\s]*",
                    RegexOptions.IgnoreCase | RegexOptions.Multiline);
                string pathUrl = re.Match(path).ToString();
                string imgPath = pathUrl.Trim(new char[] { ' ', '"', '\'' });
                if (imgPath.Trim() == string.Empty)
                {
                    imgPath = RelativePathConvert(channel, path);
                }
                // Tags with no usable URL are left untouched in the content.
                if (imgPath.Trim() != string.Empty)
                {//图片可以下载
                    try
                    {
                        DirectoryInfo di = new DirectoryInfo(channelPath + "NdImages\\");
                        if (!di.Exists)
                        {
                            di.Create();
                        }
                        // Names longer than 100 characters keep only their last 20; the stored
                        // file is NdImages\ + name without extension + dateString + ".jpg" under
                        // the channel folder, so items with different pubDates keep separate
                        // copies.
                        string fileName = PriviZo.SDK.Utility.Common.GetLegalWinName(imgPath.Substring(imgPath.LastIndexOf('/') + 1));
                        if (fileName.Length > 100)
                        {
                            fileName = fileName.Substring(fileName.Length - 20);
                        }
                        string imagePath = string.Empty;
                        imagePath = @"NdImages\" + PriviZo.SDK.Utility.Common.GetLegalWinName(fileName.Contains(".") ? fileName.Remove(fileName.LastIndexOf('.')) : fileName) + dateString + ".jpg";
                        PriviZo.SDK.Utility.Http http = new PriviZo.SDK.Utility.Http();
                        // Downloaded into the temp folder under the bare file name; the file's
                        // presence afterwards is the success test.
                        http.DownLoadFile(imgPath, Folder.TempFolder + fileName, null, false);
                        if (File.Exists(Folder.TempFolder + fileName))
                        {
                            // ImageManage.ZoonInByWeidth gets the temp file and 280, and the
                            // returned image's size goes into the new tag's height and width.
                            Image image = ImageManage.ZoonInByWeidth(Folder.TempFolder + fileName, 280);
                            Size size = image.Size;
                            // Through a stream: GDI+ under Mono opens a path itself, without MONO_IOMAP's backslashes.
                            using (FileStream stream = new FileStream(channelPath + imagePath, FileMode.Create))
                            {
                                image.Save(stream, System.Drawing.Imaging.ImageFormat.Jpeg);
                            }
                            image.Dispose();
                            GC.Collect();
                            // The stored image's bytes join singleNewsSize, then the tag is
                            // replaced by one pointing at a fixed device media path +
                            // site/channel/NdImages/…, with '\' turned into '/'.
                            singleNewsSize += (int)new FileInfo(channelPath + imagePath).Length;
                            content = content.Replace(path, "<img src=\"" +
                                "file:///var/root/Media/EBooks/Panda News/" + siteName + "/" + channelName
                                + "/" + (imagePath.Replace('\\', '/')) + "\" height="+ size.Height +" width="+size.Width+" >");
                        }
                        else
                        {
                            // A failed download or any exception removes the img tag entirely.
                            content = content.Replace(path, string.Empty);
                        }
                    }
                    catch
                    {
                        content = content.Replace(path, string.Empty);
                    }
                }
            }
            return content;
        }

        /// <summary>
        /// 获取网页编码格式
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        private string GetCharset(string s)
        {
            // IndexOf gives -1 when "charset=" is absent, making charsetStart 7, which the < 8
            // test catches. Otherwise everything after it to the end is returned, so "text/xml;
            // charset=utf-8" gives "utf-8"; the search is case-sensitive.
            int charsetStart = s.IndexOf("charset=") + 8;
            if (charsetStart < 8) return string.Empty;
            return s.Substring(charsetStart, s.Length - charsetStart);
        }

        /// <summary>
        /// 去标签
        /// </summary>
        /// <param name="strInput"></param>
        /// <returns></returns>
        private string RemoveHtmlTag(string strInput)
        {
            // Each '<' up to the nearest '>' on the same line is removed, since '.' does not match
            // a line feed; then tabs and "&nbsp;" are removed, while other entities stay.
            Regex re = new Regex(@"<.+?>",
                RegexOptions.IgnoreCase);
            strInput = re.Replace(strInput, "");

            //去掉tab 如
            strInput = strInput.Replace("\t", "");
            //去掉空格
            strInput = strInput.Replace("&nbsp;", "");
            return strInput;
        }

        /// <summary>
        /// 中断线程
        /// </summary>
        public void ThreadAbort()
        {
            // When Download was never called nothing happens and isLoading is left as it is.
            if (thread != null)
            {
                thread.Abort();
                StaticCheckClass.isLoading = false;//放在这样让线程的中断，使用户在中断后马上可以做下一次的读取RSS新闻操作
            }
        }

        /// <summary>
        /// 获取iPod上的选中频道
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, Channel> ChannelIsCheckOniPhone()
        {
            // Copies the device's channel-order file to the temp folder and reads it with the
            // encoding Common.CheckEncoding picks. Lines are split on '`' with empty fields
            // dropped, and only lines with exactly 5 fields count, keyed by field 3 trimmed, with
            // the first line winning for a duplicate key. Any exception returns what was read so
            // far, possibly nothing, which leaves every unchecked channel open to deletion in
            // LoadRss.
            Dictionary<string, Channel> channelDic = new Dictionary<string, Channel>();
            try
            {
                const string CONST_FILENAME = "rsslocalorder.ini";
                string str = "/var/mobile/Library/Preferences/PandaReader/" + CONST_FILENAME;
                string strTemp = Folder.TempFolder + CONST_FILENAME;
                string[] strInfo;
                string line = string.Empty;
                if (StaticCheckClass.ndMobile.Exists(str))
                {
                    if (StaticCheckClass.ndMobile.DownFromPhone(str, strTemp))
                    {
                        using (StreamReader sr = new StreamReader(strTemp, Common.CheckEncoding(strTemp)))
                        {
                            line = sr.ReadLine();
                            while (line != null)
                            {
                                strInfo = line.Split(new char[] { '`' }, StringSplitOptions.RemoveEmptyEntries);
                                // The next line is read before the current one is checked, so the
                                // loop advances even when a line is skipped.
                                line = sr.ReadLine();
                                if (strInfo != null && strInfo.Length == 5 && !channelDic.ContainsKey(strInfo[3].Trim()))
                                {
                                    channelDic.Add(strInfo[3].Trim(), new Channel(strInfo[2], strInfo[3]));
                                }
                            }
                        }
                    }//下载成功
                }//文件存在要下载
            }
            catch { }
            return channelDic;
        }
    }
}

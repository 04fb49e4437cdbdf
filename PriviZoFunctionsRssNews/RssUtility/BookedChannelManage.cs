/*
 * Builds and edits the RSS channel list, grouped by site. The system channels come from a cached
 * text file in the temp folder, fetched from a web service when that file is missing. User-defined
 * channels come from a separate ini file, and each channel's checked flag and last-modified time
 * come from the ini at StaticCheckClass.LocalIniPath. loadSite merges all three into a Sites
 * collection, and saveSite writes the state back. Every edit method downloads the ini it touches
 * through RssFileManage, changes it through IniClass, uploads it, and only then updates the
 * in-memory collection.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;
using PriviZo.SDK.Utility;

namespace PriviZo.Functions.RssNews.RssUtility
{
    public class BookedChannelManage
    {
        private string filePath = String.Empty;
        /// <summary>
        /// Its Download and Upload calls surround every ini change below, so each edit starts from
        /// the fetched file and ends by pushing it back.
        /// </summary>
        private RssFileManage rssFile = new RssFileManage();

        public BookedChannelManage()
        {
            filePath = StaticCheckClass.LocalIniPath;
        }

        public Sites loadSite()
        {
            Sites sites = new Sites();
            ChannelCollection channels = null;
            bool succ = false;
            Http http = new Http();

            // Once this file exists it is reused as is; the web service is only called when it is
            // missing.
            string iniFile = Folder.TempFolder + "channels.ini";
            if (!File.Exists(iniFile))
            {
                string channelName = string.Empty;
                // The request parameter is "1", the device serial and an empty channel name joined
                // by '*', then scrambled by UrlIncrypt.
                string szPara = "1*" + StaticCheckClass.ndMobile.Serial + "*" + channelName;
                szPara = new SecurityHelper().UrlIncrypt(szPara);

                string strUrl = "http://rss-service.example/rss/GetChannel.aspx?info=" + szPara;
                succ = http.DownLoadFile(strUrl, iniFile, null, false);

                if (succ)
                {
                    succ = true;
                }
                else
                {
                    // A failed download is tried once more before giving up on the system
                    // channels.
                    if (http.DownLoadFile(strUrl, iniFile, null, false))
                    {
                        succ = true;
                    }
                }
            }
            else
            {
                succ = true;
            }

            if (succ)
            {
                StreamReader r = new StreamReader(iniFile, Encoding.UTF8);
                string iniText = r.ReadToEnd();
                r.Close();

                // Rows split on CRLF with empty rows dropped, so a file with LF-only line ends
                // arrives as a single row.
                string[] rows = iniText.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
                channels = new ChannelCollection();

                // A section header closes the previous collection only after one header has been
                // seen, so no empty collection is added before the first site.
                bool first = true;
                for (int i = 0; i < rows.Length; i++)
                {
                    // Blank rows are skipped unless they are the last row, which must still reach
                    // the final add below.
                    if (rows[i].Trim() == String.Empty && i + 1 < rows.Length)
                    {
                        continue;
                    }

                    if (rows[i].Trim().StartsWith("[") && rows[i].Trim().EndsWith("]"))
                    {
                        if (!first)
                        {
                            sites.Add(channels);
                        }
                        channels = new ChannelCollection();
                        channels.Site = rows[i].Trim().TrimStart(new char[] { '[' }).TrimEnd(new char[] { ']' });
                        first = false;
                    }
                    else if (rows[i].Trim() != String.Empty)
                    {
                        // A channel row has four backtick-separated fields: "12=`Title`x`link"
                        // becomes Channel("Title", "link", 12), with the '=' trimmed from the
                        // number and the third field ignored. Rows with any other field count are
                        // skipped.
                        string[] vals = rows[i].Split(new char[] { '`' });

                        if (vals.Length == 4)
                        {
                            channels.Add(new Channel(vals[1], vals[3], int.Parse(vals[0].TrimEnd(new char[] { '=' }))));
                        }
                    }

                    // The last row closes the current collection, whether that row was a header, a
                    // channel or blank.
                    if (i + 1 == rows.Length)
                    {
                        sites.Add(channels);
                    }
                }
            }

            if (rssFile.DownloadUserDefineChannel())
            {
                // User-defined channels are only merged when DownloadUserDefineChannel reports
                // success. Each ini section becomes one non-system collection appended after the
                // system sites.
                string[] list = IniClass.GetIniAllSection(StaticCheckClass.LocalUserDefineChannelPath);
                foreach (string one in list)
                {
                    channels = new ChannelCollection();
                    string siteName = one;
                    // An empty section name is shown under the UserdefinedChannel label, but its
                    // keys are still read from the empty section name held in one.
                    if (string.IsNullOrEmpty(siteName))
                    {
                        siteName = StaticCheckClass.UserdefinedChannel;
                    }
                    channels.Site = siteName;
                    string all = IniClass.GetIniSectionAllKey(one, StaticCheckClass.LocalUserDefineChannelPath);
                    // The key names come back joined by NUL characters, so splitting on "\0"
                    // yields one channel title per entry.
                    string[] allKeys = all.Split(new string[] { "\0" }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (string channelTitle in allKeys)
                    {
                        string val = IniClass.GetIniSectionKey(one, channelTitle, StaticCheckClass.LocalUserDefineChannelPath);
                        // Keys with a blank link are dropped.
                        if (val.Trim() != string.Empty)
                        {
                            channels.Add(new Channel(channelTitle, val));
                        }
                    }
                    channels.IsSystem = false;
                    sites.Add(channels);
                }
            }

            rssFile.DownloadIni();

            for (int i = 0; i < sites.Count; i++)
            {
                for (int n = 0; n < sites[i].Count; n++)
                {
                    // State values have the form "True`<time>", as saveSite writes them. A value
                    // of "True`" marks the channel checked and leaves LastModified unchanged. A
                    // value of "false`" followed by a time clears the flag and parses that time.
                    string val = IniClass.GetIniSectionKey(sites[i].Site, sites[i][n].Title, StaticCheckClass.LocalIniPath);
                    if (val.Trim().ToLower().StartsWith("true"))
                    {
                        sites[i][n].IsChecked = true;
                    }
                    else
                    {
                        sites[i][n].IsChecked = false;
                    }
                    val = val.ToLower().Replace("true`", "").Replace("false`", "");
                    if (val.Trim() != string.Empty)
                    {
                        // An unparsable time leaves LastModified at whatever the Channel already
                        // held.
                        try
                        {
                            sites[i][n].LastModified = DateTime.Parse(val.Trim());
                        }
                        catch
                        {
                            continue;
                        }
                    }
                }
            }
            return sites;
        }

        public void saveSite(Sites sites)
        {
            for (int i = 0; i < sites.Count; i++)
            {
                for (int n = 0; n < sites[i].Count; n++)
                {
                    // Every channel of every site is written, including system ones. loadSite
                    // lowercases the value before matching, so the "True" and "False" written here
                    // still match.
                    IniClass.SetIniSectionKey(sites[i].Site, sites[i][n].Title, sites[i][n].IsChecked.ToString() + "`" + sites[i][n].LastModified.ToString(), StaticCheckClass.LocalIniPath);
                }
            }

            rssFile.UploadIni();
        }

        public int AddSite(ref Sites sites, string SiteName)
        {
            rssFile.DownloadUserDefineChannel();
            // Writes an empty key list under SiteName, so the site exists as a section even before
            // it has channels.
            IniClass.SetIniSectionAllKey(SiteName, string.Empty, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            ChannelCollection channels = new ChannelCollection();
            channels.IsSystem = false;
            channels.Site = SiteName;
            // Returns the index from sites.Add for the new collection.
            return sites.Add(channels);
        }

        public void EditSite(ref ChannelCollection channels, string siteName)
        {
            // An unchanged name returns early, before any download or upload.
            if (siteName == channels.Site)
            {
                return;
            }

            // The rename is done in both ini files by copying every key of the old section into
            // the new one and only then deleting the old section. Reversing that order would lose
            // the channels and their state.
            rssFile.DownloadUserDefineChannel();
            IniClass.SetIniSectionAllKey(siteName, string.Empty, StaticCheckClass.LocalUserDefineChannelPath);
            string all = IniClass.GetIniSectionAllKey(channels.Site, StaticCheckClass.LocalUserDefineChannelPath);
            string[] allKeys = all.Split(new string[] { "\0" }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string one in allKeys)
            {
                string val = IniClass.GetIniSectionKey(channels.Site, one, StaticCheckClass.LocalUserDefineChannelPath);
                IniClass.SetIniSectionKey(siteName, one, val, StaticCheckClass.LocalUserDefineChannelPath);
            }
            IniClass.DeleteSection(channels.Site, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            rssFile.DownloadIni();
            IniClass.SetIniSectionAllKey(siteName, string.Empty, StaticCheckClass.LocalIniPath);
            all = IniClass.GetIniSectionAllKey(channels.Site, StaticCheckClass.LocalIniPath);
            allKeys = all.Split(new string[] { "\0" }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string one in allKeys)
            {
                string val = IniClass.GetIniSectionKey(channels.Site, one, StaticCheckClass.LocalIniPath);
                IniClass.SetIniSectionKey(siteName, one, val, StaticCheckClass.LocalIniPath);
            }
            IniClass.DeleteSection(channels.Site, StaticCheckClass.LocalIniPath);
            rssFile.UploadIni();
            // An empty new name is stored in the ini under the empty section, as in loadSite, but
            // is shown under the UserdefinedChannel label.
            string temp = siteName;
            if (string.IsNullOrEmpty(temp))
            {
                temp = StaticCheckClass.UserdefinedChannel;
            }
            channels.Site = temp;
        }

        public void RemoveSite(ref Sites sites, ChannelCollection channels)
        {
            rssFile.DownloadUserDefineChannel();
            IniClass.DeleteSection(channels.Site, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            rssFile.DownloadIni();
            IniClass.DeleteSection(channels.Site, StaticCheckClass.LocalIniPath);
            rssFile.UploadIni();
            sites.Remove(channels);
        }

        public int AddChannel(ref ChannelCollection channels, string channelName, string channelLink)
        {
            rssFile.DownloadUserDefineChannel();
            IniClass.SetIniSectionKey(channels.Site, channelName, channelLink, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            // The new channel gets a fixed LastModified and is checked. The state ini gets no
            // entry for it until saveSite runs.
            Channel ch = new Channel(channelName, channelLink);
            ch.LastModified = new DateTime(1984, 4, 20);
            ch.IsChecked = true;
            return channels.Add(ch);
        }

        public void EditChannel(ref ChannelCollection channels, ref Channel channel, string channelName, string channelLink)
        {
            rssFile.DownloadUserDefineChannel();
            // The old key is deleted before the new one is set, so a rename leaves no stale key in
            // the user-defined ini.
            IniClass.DeleteSectionKey(channels.Site, channel.Title, StaticCheckClass.LocalUserDefineChannelPath);
            IniClass.SetIniSectionKey(channels.Site, channelName, channelLink, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            rssFile.DownloadIni();
            // The state under the old title is copied to the new title first. The old key is only
            // deleted when the name really changed; otherwise the delete would remove the value
            // just written.
            IniClass.SetIniSectionKey(channels.Site, channelName, IniClass.GetIniSectionKey(channels.Site, channel.Title, StaticCheckClass.LocalIniPath), StaticCheckClass.LocalIniPath);
            if (channelName != channel.Title) IniClass.DeleteSectionKey(channels.Site, channel.Title, StaticCheckClass.LocalIniPath);
            rssFile.UploadIni();

            channel.Title = channelName;
            channel.Link = channelLink;
        }

        public void RemoveChannel(ref ChannelCollection channels, Channel channel)
        {
            rssFile.DownloadUserDefineChannel();
            IniClass.DeleteSectionKey(channels.Site, channel.Title, StaticCheckClass.LocalUserDefineChannelPath);
            rssFile.UploadUserDefineChannel();

            rssFile.DownloadIni();
            IniClass.DeleteSectionKey(channels.Site, channel.Title, StaticCheckClass.LocalIniPath);
            rssFile.UploadIni();

            channels.Remove(channel);
        }
    }
}

/*
 * Reads and writes NewsInfoCollection as XML and rebuilds database rows from news files already on
 * the device. Feed uses loadNewsInfo after each zip is unzipped, and OldNewsManage.InsertOldNews
 * both before downloads and as a repair step when no server entry could be inserted.
 */
using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using PriviZo.SDK.Utility;

namespace PriviZo.Functions.RssNews.RssUtility
{
    public class ObjectSerializable
    {

        /// <summary>
        /// Deserializes from a temporary copy that is deleted in finally; returns null when the
        /// file is missing or deserialization fails.
        /// </summary>
        public static NewsInfoCollection loadNewsInfo(string xmlFilePath)
        {
            if (File.Exists(xmlFilePath))
            {
                string tempFile = Folder.TempFolder + Common.GetTempFileName();
                File.Copy(xmlFilePath, tempFile, true);
                try
                {
                    XmlSerializer xs = new XmlSerializer(typeof(NewsInfoCollection));
                    using (Stream stream = new FileStream(tempFile, FileMode.Open, FileAccess.Read))
                    {
                        NewsInfoCollection newsInfos = (NewsInfoCollection)xs.Deserialize(stream);
                        return newsInfos;
                    }
                }
                catch
                {
                    return null;
                }
                finally
                {
                    File.Delete(tempFile);
                }
            }
            return null;
        }

        /// <summary>
        /// Overwrites saveFilePath with UTF-8 XML; any exception returns false.
        /// </summary>
        public static bool SerialNewsInfo(NewsInfoCollection newsinfos,string saveFilePath)
        {
            try
            {
                XmlSerializer xs = new XmlSerializer(typeof(NewsInfoCollection));
                StreamWriter sw = new StreamWriter(saveFilePath, false, Encoding.UTF8);
                xs.Serialize(sw, newsinfos);
                sw.Flush();
                sw.Close();
                return true;
            }
            catch
            {
                return false;
            }
        }
    }
    /// <summary>
    /// 老库新闻处理
    /// </summary>
    public class OldNewsManage
    {
        public OldNewsManage()
        { }
        /// <summary>
        /// 导入老库新闻
        /// </summary>
        /// <returns></returns>
        public bool InsertOldNews()
        {
            // Runs only for a non-null device whose VersionNumber is at least 200; it then returns
            // true even if nothing was inserted, and false otherwise.
            if (StaticCheckClass.ndMobile != null && StaticCheckClass.ndMobile.VersionNumber >= 200)
            {
                string[] siteDirs = StaticCheckClass.ndMobile.GetDirectories(StaticCheckClass.iPhoneNewsPath);
                foreach (string siteDir in siteDirs)
                {
                    string[] channelDirs = StaticCheckClass.ndMobile.GetDirectories(StaticCheckClass.iPhoneNewsPath + siteDir + "/");
                    foreach (string channelDir in channelDirs)
                    {
                        string[] files = StaticCheckClass.ndMobile.GetFiles(StaticCheckClass.iPhoneNewsPath + siteDir + "/" + channelDir + "/");
                        foreach (string f in files)
                        {
                            if (f.EndsWith(".html"))
                            {
                                // A name without a readable "(date)" is skipped.
                                try
                                {
                                    // For "Title(stamp).html" the title is the text before the
                                    // last '(' and the stamp, with '_' back to ':', is the date;
                                    // the row gets an empty summary, the path "site/channel/file",
                                    // the channel folder as type and the site folder as source.
                                    var t = f.Substring(0, f.LastIndexOf('('));
                                    var dt = DateTime.Parse(f.Substring(f.LastIndexOf('(') + 1, f.LastIndexOf(')') - f.LastIndexOf('(') - 1).Replace('_', ':'));
                                    long size = StaticCheckClass.ndMobile.FileSize(StaticCheckClass.iPhoneNewsPath + siteDir + "/"
                                        + channelDir + "/" + f);
                                    StaticCheckClass.rssDb.InsertRss(t,"", siteDir + "/" + channelDir + "/" + f, dt, channelDir, siteDir, (int)size, string.Empty);
                                }
                                catch { }
                            }
                        }
                    }
                }
                return true;
            }
            return false;
        }
    }
}

/*
 * Tests the RSS news function against a phone file tree under a temp folder and a local news
 * server. Channel lists are loaded, edited and saved, and the add-channel dialog validates input.
 * Feed downloads news into local folders and the SQLite news table, RssFileManage uploads and
 * prunes it, RssDB reloads, inserts and deletes rows, and SecurityHelper round-trips strings. The
 * phone is chosen through PHONE_ROOT and device.values before the phone interface is built. Feed
 * URLs on any host reach the news server through the default web proxy. StaticCheckClass paths and
 * Folder.TempFolder are shared across tests, so the constructor clears their leftovers and Dispose
 * deletes only the temp files a test added.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PriviZo.Functions.RssNews;
using PriviZo.Functions.RssNews.RssUtility;
using PriviZo.Mobile.iPhone;
using PriviZo.SDK.Utility;
using Xunit;

// The RSS news function (011) against the stand-in phone (a temp folder) and the stand-in news
// server (stubs/newsserver), started here on 127.0.0.1 and reached through the proxy setting.
public class RssTests : IDisposable
{
    readonly string root = Path.Combine(Path.GetTempPath(), "rss" + Guid.NewGuid().ToString("N"));
    readonly string phone, data;
    /// <summary>
    /// Files already in Folder.TempFolder before the test; Dispose keeps these and deletes the
    /// rest.
    /// </summary>
    readonly string[] temps;
    Process server;

    public RssTests()
    {
        phone = root + "/phone";
        data = root + "/data";
        Directory.CreateDirectory(data);
        // Clears channel files and the database left by earlier runs, so each load starts empty;
        // File.Delete does nothing for a missing file.
        foreach (string f in new[] { StaticCheckClass.LocalIniPath, StaticCheckClass.LocalUserDefineChannelPath, Folder.TempFolder + "channels.ini", Folder.TempFolder + "rss.db", Folder.TempFolder + "pic.png" })
            File.Delete(f);
        if (Directory.Exists(StaticCheckClass.LocalNewsDic))
            Directory.Delete(StaticCheckClass.LocalNewsDic, true);
        // CreateDirectory returns the folder whether or not it already existed.
        temps = Directory.GetFiles(Directory.CreateDirectory(Folder.TempFolder).FullName);
        Directory.CreateDirectory(phone + "/private/var/root/Media/ndDaemon/cmd");
        File.WriteAllText(phone + "/device.values", "SerialNumber=RSS01\nProductVersion=3.1.2\n");
        // Set before the phone interface is created, so it is built on this folder; every RSS
        // class reaches the phone through StaticCheckClass.ndMobile.
        Environment.SetEnvironmentVariable("PHONE_ROOT", phone);
        var mobile = new iPhoneInterface();
        mobile.ConnectMode = ConnectMode.USB;
        StaticCheckClass.ndMobile = mobile;
        string dir = Path.GetDirectoryName(typeof(RssTests).Assembly.Location);
        while (!File.Exists(dir + "/stubs/newsserver/newsserver.py"))
            dir = Path.GetDirectoryName(dir);
        // The server is given the data folder. It prints its port as the first line of output, and
        // ReadLine blocks until then.
        server = Process.Start(new ProcessStartInfo("python3", "\"" + dir + "/stubs/newsserver/newsserver.py\" \"" + data + "\"") { UseShellExecute = false, RedirectStandardOutput = true });
        // All WebRequest traffic, including the feeds.example and news.example URLs, goes through
        // the news server acting as proxy.
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", int.Parse(server.StandardOutput.ReadLine()));
    }

    public void Dispose()
    {
        server.Kill();
        server.WaitForExit();
        // The phone's folder itself stays: the stand-in would report an unplugged phone on another thread.
        foreach (string d in Directory.GetDirectories(phone)) Directory.Delete(d, true);
        Directory.Delete(data, true);
        // Folder is the runner's folder under xunit: what the jobs left there goes, so that no later run reads it.
        foreach (string f in Directory.GetFiles(Directory.CreateDirectory(Folder.TempFolder).FullName))
            if (Array.IndexOf(temps, f) < 0) File.Delete(f);
        if (Directory.Exists(StaticCheckClass.LocalNewsDic))
            Directory.Delete(StaticCheckClass.LocalNewsDic, true);
    }

    /// <summary>
    /// Maps a path as the phone sees it to the file under the phone folder.
    /// </summary>
    string OnPhone(string path) { return phone + path; }

    void PhoneFile(string path, string text)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(OnPhone(path)));
        File.WriteAllText(OnPhone(path), text);
    }

    /// <summary>
    /// Uses the underscore time format seen in news file names, e.g. "Fresh(" + Stamp(...) +
    /// ").html".
    /// </summary>
    static string Stamp(DateTime t) { return t.ToString("yyyy-MM-dd HH_mm_ss"); }

    /// <summary>
    /// Returns the names and types of the rssinfo rows, sorted by name. Names joins the first
    /// column with ";", e.g. "A;B;".
    /// </summary>
    static DataTable Rows(string dbFile)
    {
        string error = string.Empty;
        using (var conn = SQLiteClass.GetSQLiteConnection("Data Source=" + dbFile + ";Version=3"))
            return SQLiteClass.ExecuteSQL("select name,type from rssinfo order by name", conn, ref error);
    }

    static string Names(DataTable t)
    {
        string s = "";
        foreach (DataRow r in t.Rows) s += r[0] + ";";
        return s;
    }

    [Fact]
    public void LoadSiteReadsServerAndPhoneChannelsAndSaveSiteWritesCheckedStates()
    {
        DateTime recent = DateTime.Now.AddDays(-1);
        // The section name carries a trailing space and a whitespace-only line follows; loadSite
        // must still read both entries, with ids 3 and 4.
        File.WriteAllText(data + "/channels.ini", "[Suite] \r\n3=`Tech`x`http://news.example/3\r\n4=`Sport`x`http://news.example/4\r\n \r\n");
        PhoneFile(StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist", "[Mine]\r\nBlog=http://feeds.example/blog.xml\r\n");
        // Only Tech is marked checked, with a last-modified time, so Sport loads unchecked.
        PhoneFile(StaticCheckClass.iPhoneIniPath + "RssSource.plist", "[Suite]\r\nTech=True`" + recent + "\r\n");
        var manage = new BookedChannelManage();
        Sites sites = manage.loadSite();
        Assert.Equal(2, sites.Count);
        Assert.True(sites[0].IsSystem);
        Assert.Equal("Suite", sites[0].Site);
        Assert.Equal(3, sites[0][0].ID);
        Assert.True(sites[0][0].IsChecked);
        // Compared as strings, so the value only has to survive the file's text form.
        Assert.Equal(recent.ToString(), sites[0][0].LastModified.ToString());
        Assert.False(sites[0][1].IsChecked);
        Assert.False(sites[1].IsSystem);
        Assert.Equal("http://feeds.example/blog.xml", sites[1][0].Link);

        sites[0][1].IsChecked = true;
        manage.saveSite(sites);
        // Saving writes Sport's new checked state into the phone's RssSource file.
        Assert.Contains("Sport=True", File.ReadAllText(OnPhone(StaticCheckClass.iPhoneIniPath + "RssSource.plist")));
    }

    [Fact]
    public void SitesAndChannelsChangeTheListsAndThePhoneFiles()
    {
        File.WriteAllText(data + "/channels.ini", "");
        var manage = new BookedChannelManage();
        Sites sites = new Sites();
        // AddSite returns the index of the new site in the list.
        ChannelCollection mine = sites[manage.AddSite(ref sites, "Mine")];
        manage.AddChannel(ref mine, "Blog", "http://feeds.example/blog.xml");
        manage.saveSite(sites);
        Channel blog = mine[0];
        manage.EditChannel(ref mine, ref blog, "Blog2", "http://feeds.example/blog2.xml");
        // The second edit keeps the title and changes only the link.
        manage.EditChannel(ref mine, ref blog, "Blog2", "http://feeds.example/blog3.xml");
        manage.EditSite(ref mine, "Ours");
        Sites loaded = manage.loadSite();
        Assert.Equal("Ours", loaded[0].Site);
        Assert.Equal("Blog2", loaded[0][0].Title);
        Assert.Equal("http://feeds.example/blog3.xml", loaded[0][0].Link);
        // A channel added this way loads as checked.
        Assert.True(loaded[0][0].IsChecked);

        manage.RemoveChannel(ref mine, blog);
        Assert.Equal(0, mine.Count);
        manage.RemoveSite(ref sites, mine);
        Assert.Equal(0, sites.Count);
        // Removing the last channel and site leaves nothing on the phone to load.
        Assert.Equal(0, manage.loadSite().Count);
    }

    [Fact]
    public void AddChannelDialogRefusesBadInputThenAddsAndCancels()
    {
        var channels = new ChannelCollection();
        channels.Site = "Mine";
        channels.Add(new Channel("Blog", "http://feeds.example/blog.xml"));
        int messages = 0;
        var closer = new System.Windows.Forms.Timer { Interval = 100 };
        // Every 100 ms, closes the first open message box form it finds and counts it, so each
        // validation message ends without a user.
        closer.Tick += delegate
        {
            foreach (Form f in Application.OpenForms)
                if (f.GetType().Name == "MessageBoxForm") { messages++; f.Close(); break; }
        };
        closer.Start();
        using (var dialog = new AddRssChannel(channels, StaticCheckClass.ndResource))
        {
            dialog.Show();
            Control[] name = dialog.Controls.Find("txtChannelName", false), link = dialog.Controls.Find("txtRssLink", false);
            Control ok = dialog.Controls.Find("btn_ok", false)[0];
            Assert.Equal("添加栏目", dialog.Text);
            MethodInfo click = typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance);
            // The four rejected inputs are a blank name, a link that is no address, a link whose
            // scheme is not http, and the duplicate name Blog. Each leaves the dialog open and
            // shows one message.
            foreach (string[] bad in new[] { new[] { " ", "http://a/b.xml" }, new[] { "News", "not an address" }, new[] { "News", "h_p://a/b.xml" }, new[] { "Blog", "http://a/b.xml" } })
            {
                name[0].Text = bad[0];
                link[0].Text = bad[1];
                click.Invoke(ok, new object[] { EventArgs.Empty });
                Assert.True(dialog.Visible);
            }
            Assert.Equal(4, messages);
            Assert.Equal(1, channels.Count);

            // The link from the last rejected attempt stays, so only the name changes.
            name[0].Text = "News";
            click.Invoke(ok, new object[] { EventArgs.Empty });
            Assert.Equal(DialogResult.OK, dialog.DialogResult);
            Assert.Equal("News", channels[1].Title);
            Assert.Contains("News=http://a/b.xml", File.ReadAllText(OnPhone(StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist")));
        }
        using (var dialog = new AddRssChannel(channels, StaticCheckClass.ndResource))
        {
            dialog.Show();
            // Exit closes the second dialog with Cancel.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dialog.Controls.Find("btn_exit", false)[0], new object[] { EventArgs.Empty });
            Assert.Equal(DialogResult.Cancel, dialog.DialogResult);
        }
        closer.Dispose();
    }

    [Fact]
    public void DownloadWritesNewsAndRowsAndSkipsWhatThePhoneHas()
    {
        // Both times use the "r" format (RFC 1123), as RSS pubDate does.
        string fresh = DateTime.UtcNow.AddHours(-1).ToString("r"), had = DateTime.UtcNow.AddHours(-2).ToString("r");
        // A 560 × 100 image, which ends up stored locally at half size (280 × 50).
        using (var pic = new Bitmap(560, 100)) pic.Save(data + "/pic.png", System.Drawing.Imaging.ImageFormat.Png);
        // The description holds absolute and relative image sources plus style and script blocks;
        // the saved page keeps only "KeptToo" of the text around them.
        File.WriteAllText(data + "/feed.xml", "<?xml version=\"1.0\"?><rss><channel><title>Blog</title><pubDate>" + DateTime.UtcNow.AddDays(-3).ToString("r") + "</pubDate>"
            + "<item><title>Fresh</title><link>http://feeds.example/1</link><description>&lt;p&gt;Hello&lt;img src=\"http://feeds.example/pic.png\" /&gt;&lt;img src=pic.png&gt;&lt;/p&gt;"
            + "&lt;style&gt;p{}&lt;/style&gt;Kept&lt;script&gt;a()&lt;/script&gt;Too&lt;style&gt;q{}&lt;/style&gt;&lt;script&gt;b()&lt;/script&gt;</description><pubDate>" + fresh + "</pubDate></item>"
            + "<item><title>Had</title><link>http://feeds.example/2</link><description>Old one</description><pubDate>" + had + "</pubDate></item></channel></rss>");
        File.WriteAllText(data + "/channels.ini", "[Suite]\r\n7=`Headlines`x`y\r\n");
        string story = "Story(" + Stamp(DateTime.Now) + ").html";
        Directory.CreateDirectory(data + "/news/7");
        File.WriteAllText(data + "/news/7/" + story, "<html>story</html>");
        var infos = new NewsInfoCollection();
        infos.Add(new NewsInfo { Title = "Story", Summary = "s", FileFullPath = story, UpdateDate = DateTime.Now, NewsType = "Headlines", Source = "Suite", FileSize = 18, Keyword = "" });
        ObjectSerializable.SerialNewsInfo(infos, data + "/news/7/NewsInfo.xml");
        // A GB2312-encoded feed, which must be decoded correctly to store the title in the
        // database.
        File.WriteAllBytes(data + "/feed.gb", System.Text.Encoding.GetEncoding("GB2312").GetBytes("<rss><channel><item><title>新闻</title><link>http://feeds.example/3</link><description>中文</description><pubDate>" + fresh + "</pubDate></item></channel></rss>"));
        PhoneFile(StaticCheckClass.iPhoneIniPath + "UserDefineChannel.plist", "[Mine]\r\nBlog=http://feeds.example/feed.xml\r\nGb=http://feeds.example/feed.gb\r\n");
        PhoneFile(StaticCheckClass.iPhoneIniPath + "RssSource.plist", "[Mine]\r\nBlog=True\r\nGb=True\r\n[Suite]\r\nHeadlines=True\r\n");
        // Had is already on the phone, named after its pubDate with ':' turned into '_', so the
        // download skips it.
        PhoneFile(StaticCheckClass.iPhoneNewsPath + "Mine/Blog/Had(" + had.Replace(':', '_') + ").html", "had");
        StaticCheckClass.rssDb.Reload();

        var feed = new Feed();
        feed.FullSite = new BookedChannelManage().loadSite();
        var done = new ManualResetEvent(false);
        int[] counts = null;
        feed.ReadFinish += (s, updated, timedOut, unchanged) => { counts = new[] { updated, timedOut, unchanged }; done.Set(); };
        feed.Download();
        Assert.True(done.WaitOne(60000));
        Assert.Equal(new[] { 3, 0, 0 }, counts);
        // The channel's LastModified comes from the feed channel's own pubDate (three days back),
        // not from its items.
        Assert.True(feed.FullSite[1][0].LastModified < DateTime.Now.AddDays(-2));

        string blog = StaticCheckClass.LocalNewsDic + "Mine\\Blog\\";
        Assert.Contains("KeptToo", File.ReadAllText(blog + "Fresh(" + fresh.Replace(':', '_') + ").html"));
        Assert.False(File.Exists(blog + "Had(" + had.Replace(':', '_') + ").html"));
        using (Image image = Image.FromStream(File.OpenRead(Directory.GetFiles(blog + "NdImages")[0])))
            Assert.Equal(new Size(280, 50), image.Size);
        Assert.True(File.Exists(StaticCheckClass.LocalNewsDic + "Suite\\Headlines\\" + story));
        // No downloaded feed is left in temp files.
        Assert.DoesNotContain(Directory.GetFiles(Folder.TempFolder, "*.tmp"), f => File.ReadAllText(f).StartsWith("<?xml"));
        // Had is on the phone without rss.db there: it enters the database as old news.
        Assert.Equal("Fresh;Had;Story;新闻;", Names(Rows(Folder.TempFolder + "rss.db")));

        // Right after, no suite news is newer than the channel's last update (Blog's and Gb's are not on the phone yet: they sit out).
        feed.FullSite[1][0].IsChecked = feed.FullSite[1][1].IsChecked = false;
        done.Reset();
        feed.Download();
        Assert.True(done.WaitOne(60000));
        // Only Headlines is still checked, and it counts as unchanged.
        Assert.Equal(new[] { 0, 0, 1 }, counts);
        Assert.Equal("Fresh;Had;Story;新闻;", Names(Rows(Folder.TempFolder + "rss.db")));
    }

    [Fact]
    public void UploadNewsCopiesOnlyNewsNotOutOfDate()
    {
        string blog = StaticCheckClass.LocalNewsDic + "Mine/Blog/";
        Directory.CreateDirectory(blog + "NdImages");
        // One file 20 days old, one with no stamp, plus NewsInfo.xml and an image. Only Fresh and
        // the image reach the phone.
        string fresh = "Fresh(" + Stamp(DateTime.Now) + ").html", old = "Old(" + Stamp(DateTime.Now.AddDays(-20)) + ").html";
        foreach (string f in new[] { fresh, old, "NoDate.html", "NewsInfo.xml", "NdImages/pic(" + Stamp(DateTime.Now) + ").jpg" })
            File.WriteAllText(blog + f, "<img src=\"file:///var/root/Media/EBooks/Panda News/x.jpg\">");
        string summary = new RssFileManage().UploadNews();
        string target = OnPhone(StaticCheckClass.iPhoneNewsPath + "Mine/Blog/");
        Assert.Contains("Fresh", summary);
        Assert.Equal(new[] { target + fresh }, Directory.GetFiles(target));
        // Image paths in the uploaded page are rewritten for the phone.
        Assert.Contains("/var/mobile/Media", File.ReadAllText(target + fresh));
        Assert.Single(Directory.GetFiles(target + "NdImages"));
        Assert.Contains("PandaReader", File.ReadAllText(phone + "/daemon.log"));
    }

    [Fact]
    public void DeleteOldNewRemovesOldFilesAndRows()
    {
        string news = StaticCheckClass.iPhoneNewsPath;
        string fresh = "Fresh(" + Stamp(DateTime.Now) + ").html", old = "Old(" + Stamp(DateTime.Now.AddDays(-20)) + ").html";
        PhoneFile(news + "Mine/Blog/" + fresh, "f");
        PhoneFile(news + "Mine/Blog/" + old, "o");
        PhoneFile(news + "Mine/Gone/" + old, "o");
        StaticCheckClass.rssDb.Reload();
        StaticCheckClass.rssDb.InsertRss("Fresh", "", "Mine/Blog/" + fresh, DateTime.Now, "Blog", "Mine", 1, "");
        StaticCheckClass.rssDb.InsertRss("Old", "", "Mine/Blog/" + old, DateTime.Now.AddDays(-20), "Blog", "Mine", 1, "");
        var manage = new RssFileManage();
        var done = new ManualResetEvent(false);
        int deleted = 0;
        manage.DeleteProgress += (channel, file) => deleted++;
        manage.DeleteFinish += () => done.Set();
        manage.DeleteOldNew();
        Assert.True(done.WaitOne(30000));
        // Both 20-day-old files are deleted; Gone becomes empty and is removed, and rss.db on the
        // phone keeps only Fresh's row.
        Assert.Equal(2, deleted);
        Assert.Equal(new[] { OnPhone(news + "Mine/Blog/" + fresh) }, Directory.GetFiles(OnPhone(news + "Mine/Blog")));
        Assert.False(Directory.Exists(OnPhone(news + "Mine/Gone")));
        Assert.Equal("Fresh;", Names(Rows(OnPhone(news + "rss.db"))));
    }

    [Fact]
    public void RssDbReloadsInsertsDeletesAndUploads()
    {
        RssDB db = StaticCheckClass.rssDb;
        PhoneFile(StaticCheckClass.iPhoneNewsPath + "db.ini", "");
        PhoneFile(StaticCheckClass.iPhoneNewsPath + "Mine/Blog/A(2026-01-02 03_04_05).html", "a");
        Assert.True(db.Reload());
        // Reload removes db.ini from the phone.
        Assert.False(File.Exists(OnPhone(StaticCheckClass.iPhoneNewsPath + "db.ini")));
        // A summary containing an apostrophe still inserts.
        Assert.True(db.InsertRss("A", "it's", "Mine/Blog/A(2026-01-02 03_04_05).html", DateTime.Now, "Blog", "Mine", 1, ""));
        Assert.True(db.InsertRss("B", "", "Mine/Blog/B.html", DateTime.Now, "Blog", "Mine", 1, ""));
        Assert.True(db.InsertRss("C", "", "Mine/Other/C.html", DateTime.Now, "Other", "Mine", 1, ""));
        Assert.True(db.UploadDb());
        File.Delete(Folder.TempFolder + "rss.db");
        // After UploadDb, deleting the local file and reloading restores the same rows from the
        // phone.
        Assert.True(db.Reload());
        Assert.Equal("A;B;C;", Names(Rows(Folder.TempFolder + "rss.db")));
        Assert.True(db.DeleteByChannelTitle("Other"));
        // A and B share a channel; B's row goes and A's stays. A's file is on the phone and B's is
        // not.
        Assert.True(db.DeleteEmptyLink());
        Assert.Equal("A;", Names(Rows(Folder.TempFolder + "rss.db")));

        PhoneFile(StaticCheckClass.iPhoneNewsPath + "Mine/Blog/NoDate.html", "n");
        Assert.True(db.Reload(true));
        // The undated file adds no row.
        Assert.True(new OldNewsManage().InsertOldNews());
        Assert.Equal("A;", Names(Rows(Folder.TempFolder + "rss.db")));
    }

    [Fact]
    public void SecurityHelperRoundTripsAndHidesThePlainBase64()
    {
        var helper = new SecurityHelper();
        string info = "1*SERIAL**280*7*2026-12-15 10:00:00 新闻";
        string encoded = helper.UrlIncrypt(info);
        // The encoded text differs from plain Base64 of its UTF-16 bytes, yet decodes back
        // exactly; input that does not decode yields "error".
        Assert.NotEqual(Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(info)), encoded);
        Assert.Equal(info, helper.UrlDecrypt(encoded));
        Assert.Equal("error", helper.UrlDecrypt("#"));
    }
}

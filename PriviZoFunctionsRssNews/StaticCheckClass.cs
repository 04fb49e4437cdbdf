using PriviZo.Functions.RssNews.RssUtility;
using PriviZo.Mobile.iPhone;
using PriviZo.SDK.Utility;
using PriviZo.Windows.Forms;

namespace PriviZo.Functions.RssNews
{
    /// <summary>
    /// 新闻功能的共用状态：手机、新闻数据库、资源、路径和设置
    /// </summary>
    public static class StaticCheckClass
    {
        private static iPhoneInterface mobile;

        /// <summary>
        /// 当前连接的手机；设置时同时为它建立新闻数据库 rssDb
        /// </summary>
        public static iPhoneInterface ndMobile
        {
            get { return mobile; }
            set
            {
                mobile = value;
                rssDb = new RssDB(value);
            }
        }

        /// <summary>
        /// ndMobile 的新闻数据库
        /// </summary>
        public static RssDB rssDb;

        /// <summary>
        /// 资源（语言文字）
        /// </summary>
        public static ResourceInterface ndResource = new ResourceInterface();

        /// <summary>
        /// Versions below 200 keep the reader's media and settings under /var/root, later ones
        /// under /var/mobile (see RssFileManage.ChangeNewsImagePath).
        /// </summary>
        private static string PhoneHome
        {
            get { return mobile != null && mobile.VersionNumber < 200 ? "/var/root/" : "/var/mobile/"; }
        }

        /// <summary>
        /// 手机上的新闻目录
        /// </summary>
        public static string iPhoneNewsPath
        {
            get { return PhoneHome + "Media/EBooks/Panda News/"; }
        }

        /// <summary>
        /// 手机上阅读器的配置目录
        /// </summary>
        public static string iPhoneIniPath
        {
            get { return PhoneHome + "Library/Preferences/PandaReader/"; }
        }

        public static readonly string LocalIniPath = Folder.TempFolder + "RssSource.plist";
        public static readonly string LocalUserDefineChannelPath = Folder.TempFolder + "UserDefineChannel.plist";
        public static readonly string LocalNewsDic = Folder.DataFolder + "RssNews\\";

        /// <summary>
        /// 没有站点名的自定义频道显示的名称
        /// </summary>
        public static string UserdefinedChannel = "自定义频道";

        /// <summary>
        /// 是否删除手机上未选中频道的新闻
        /// </summary>
        public static bool isDeleteUncheck = false;

        /// <summary>
        /// 只下载多少天内的新闻，0为不限
        /// </summary>
        public static int deleteDates = 0;

        /// <summary>
        /// 是否下载新闻中的图片
        /// </summary>
        public static bool isLoadImage = true;

        /// <summary>
        /// 是否正在读取新闻
        /// </summary>
        public static bool isLoading = false;
    }
}

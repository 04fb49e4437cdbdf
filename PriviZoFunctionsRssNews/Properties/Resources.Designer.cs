namespace PriviZo.Functions.RssNews.Properties
{
    /// <summary>
    /// 强类型资源类（Resources.resx）
    /// </summary>
    internal class Resources
    {
        private static System.Resources.ResourceManager resourceMan;
        private static System.Globalization.CultureInfo resourceCulture;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new System.Resources.ResourceManager("PriviZo.Functions.RssNews.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static System.Drawing.Bitmap background_white
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("background_white", resourceCulture); }
        }

        internal static System.Drawing.Bitmap btn
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("btn", resourceCulture); }
        }

        internal static System.Drawing.Bitmap btn_d
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("btn_d", resourceCulture); }
        }

        internal static System.Drawing.Bitmap btn_h
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("btn_h", resourceCulture); }
        }

        internal static System.Drawing.Bitmap close
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("close", resourceCulture); }
        }

        internal static System.Drawing.Bitmap close_d
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("close_d", resourceCulture); }
        }

        internal static System.Drawing.Bitmap close_h
        {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("close_h", resourceCulture); }
        }
    }
}

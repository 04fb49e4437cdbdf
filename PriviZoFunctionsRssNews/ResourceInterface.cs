/*
 * ResourceInterface hands out one LanguageResource for its lifetime, and that object forwards each
 * key lookup to PriviZo.Mobile.iPhone.Language.GetString, adding nothing of its own.
 */
namespace PriviZo.Windows.Forms
{
    /// <summary>
    /// 交给功能和对话框的资源：语言文字
    /// </summary>
    public class ResourceInterface
    {
        private readonly LanguageResource language = new LanguageResource();

        public LanguageResource Language
        {
            get { return language; }
        }
    }

    /// <summary>
    /// 语言文字，取自手机库PriviZoMobileiPhone的Language模块
    /// </summary>
    public class LanguageResource
    {
        public string GetString(string key)
        {
            return PriviZo.Mobile.iPhone.Language.GetString(key);
        }
    }
}

/*
 * NewsInfo holds one news entry as plain public fields, and NewsInfoCollection is a List of them
 * with no behaviour of its own.
 */
using System;
using System.Collections.Generic;

namespace PriviZo.Functions.RssNews.RssUtility
{
    /// <summary>
    /// 新闻包中NewsInfo.xml的一条新闻
    /// </summary>
    public class NewsInfo
    {
        public string Title;
        public string Summary;
        /// <summary>
        /// 相对频道目录的文件路径
        /// </summary>
        public string FileFullPath;
        /// <summary>
        /// Stays DateTime.MinValue until a value is assigned.
        /// </summary>
        public DateTime UpdateDate;
        public string NewsType;
        public string Source;
        public int FileSize;
        public string Keyword;
    }

    /// <summary>
    /// NewsInfo.xml的内容
    /// </summary>
    public class NewsInfoCollection : List<NewsInfo>
    {
    }
}

/*
 * ChannelCollection is a typed list of Channel objects tagged with a site name and a system flag;
 * Item is a serializable news entry with title, link, description and a publication date.
 */
using System;

namespace PriviZo.Functions.RssNews.RssUtility
{
    /// <summary>
    /// 一个站点的频道列表
    /// </summary>
    public class ChannelCollection : System.Collections.CollectionBase
    {
        string site;
        /// <summary>
        /// 站点名
        /// </summary>
        public string Site
        {
            get { return site; }
            set { site = value; }
        }

        /// <summary>
        /// A new collection counts as a system site until IsSystem is set to false.
        /// </summary>
        bool isSystem = true;
        /// <summary>
        /// 是否系统（频道服务器）的站点；自定义站点为false
        /// </summary>
        public bool IsSystem
        {
            get { return isSystem; }
            set { isSystem = value; }
        }

        public Channel this[int index]
        {
            // The cast throws InvalidCastException if something other than a Channel was put into
            // the list through the base class's untyped interface.
            get { return (Channel)List[index]; }
            set { List[index] = value; }
        }

        public int Add(Channel channel)
        {
            // Returns the index the channel was stored at; the same channel can be added more than
            // once.
            return List.Add(channel);
        }

        public void Remove(Channel channel)
        {
            // Only the first matching entry is removed, matched by Equals, and CollectionBase
            // throws ArgumentException when the channel is not in the list.
            List.Remove(channel);
        }
    }

    /// <summary>
    /// 一条新闻
    /// </summary>
    [Serializable]
    public class Item
    {
        string title;
        public string Title
        {
            get { return title; }
            set { title = value; }
        }
        string link;
        public string Link
        {
            get { return link; }
            set { link = value; }
        }
        string description;
        public string Description
        {
            get { return description; }
            set { description = value; }
        }
        string pubDate;
        /// <summary>
        /// The date is kept as text exactly as given and is never parsed here.
        /// </summary>
        public string PubDate
        {
            get { return pubDate; }
            set { pubDate = value; }
        }
    }
}

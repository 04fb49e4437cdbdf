/*
 * Serializable holder for one RSS channel: its title, link, description, checked flag, ID,
 * last-modified time and its own item collection.
 */
using System;
namespace PriviZo.Functions.RssNews.RssUtility
{
    [Serializable]
    public class Channel
    {
        public Channel()
        {
        }
        public Channel(string title, string link)
        {
            this.link = link;
            this.title = title;
        }
        public Channel(string title, string link,int id)
        {
            this.link = link;
            this.title = title;
            this.id = id;
        }
        string title;
        public string Title
        {
            get { return title; }
            set { this.title = value; }
        }
        string link;
        public string Link
        {
            get { return link; }
            set { this.link = value; }
        }
        string description;

        public string Description
        {
            get { return description; }
            set { description = value; }
        }
        bool isChecked;

        public bool IsChecked
        {
            get { return isChecked; }
            set { isChecked = value; }
        }
        /// <summary>
        /// Starts seven days before creation, and the setter only moves it forward. From now minus
        /// 7 days, setting now minus 10 days is ignored, while now minus 1 day is kept.
        /// </summary>
        DateTime lastModify = DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0, 0));

        public DateTime LastModified
        {
            get
            {
                return lastModify;
            }
            set
            {
                if (lastModify < value)
                    lastModify = value;
            }
        }
        /// <summary>
        /// Each channel owns one collection, and Items has no setter, so callers fill it rather
        /// than replace it.
        /// </summary>
        ItemCollection items = new ItemCollection();
        public ItemCollection Items
        {
            get { return items; }
        }
        /// <summary>
        /// Stays -1 unless an ID is passed in or set later.
        /// </summary>
        int id = -1;
        /// <summary>
        /// 频道ID
        /// </summary>
        public int ID
        {
            get { return id; }
            set { id = value; }
        }
    }
}

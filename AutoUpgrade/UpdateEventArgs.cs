/*
 * Carries an upgrade event's type, an optional message and Finished/Total counts, and turns them
 * into display text, preferring a given message over text built from the type.
 */
namespace AutoUpdater2
{
    using System;

    internal class UpdateEventArgs : EventArgs
    {
        /// <summary>
        /// Neither constructor sets Total or Finished, so callers assign them, and until they do a
        /// progress text reads 0/0.
        /// </summary>
        public EVENT_TYPE Type;
        public int Total;
        public int Finished;
        private string m_strMessage;

        public UpdateEventArgs(EVENT_TYPE type)
            : this(type, null)
        {
        }

        public UpdateEventArgs(EVENT_TYPE type, string message)
        {
            this.Type = type;
            this.m_strMessage = message;
        }

        /// <summary>
        /// The text for lblProgress and the tray tip: the message where one was given, else the
        /// event with its progress.
        /// </summary>
        public override string ToString()
        {
            // An empty message counts as none, so UpdateEventArgs(type, "") falls through to the
            // type's own text.
            if (!string.IsNullOrEmpty(this.m_strMessage))
            {
                return this.m_strMessage;
            }
            switch (this.Type)
            {
                case EVENT_TYPE.CHECKING_UPGRADE:
                    return "正在检查更新";
                case EVENT_TYPE.DOWNLOADING_FILE:
                    return string.Format("正在下载更新文件 {0}/{1}", this.Finished, this.Total);
                case EVENT_TYPE.UPGRADING:
                    return string.Format("正在升级 {0}/{1}", this.Finished, this.Total);
                default:
                    // Types without a case here show their enum member name.
                    return this.Type.ToString();
            }
        }
    }
}

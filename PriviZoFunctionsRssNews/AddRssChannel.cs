/*
 * Dialog that either adds a new RSS channel to a shared ChannelCollection or edits one already in
 * it. The constructor chosen sets the mode: the two add constructors leave IsEdit false (one also
 * prefills both text boxes), and the edit constructor stores the channel and sets IsEdit.
 * SetInterface swaps the designer's placeholder captions for localized text. On OK the trimmed
 * inputs are checked: a name must be given, the address must have a scheme, and the title must not
 * clash with another channel. BookedChannelManage then adds or edits the channel, and the dialog
 * closes with DialogResult.OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using PriviZo.Windows.Forms;
using PriviZo.Functions.RssNews.RssUtility;
using System.Text.RegularExpressions;
namespace PriviZo.Functions.RssNews
{
    /// <summary>
    /// 添加Rss频道对话框
    /// </summary>
    public partial class AddRssChannel : ndGuiBaseForm
    {
        /// <summary>
        /// The handler checks this collection for duplicate titles and passes it by ref to
        /// BookedChannelManage; when it is null, OK just closes the dialog.
        /// </summary>
        private ChannelCollection channels;
        /// <summary>
        /// Only the edit constructor sets this, so it stays null in add mode and is read only when
        /// IsEdit is true.
        /// </summary>
        private Channel channel;
        /// <summary>
        /// In edit mode InitControls fills the fields from channel, and OK lets the name equal
        /// channel's own title and calls EditChannel instead of AddChannel.
        /// </summary>
        private bool IsEdit;
        /// <summary>
        /// 添加栏目构造函数
        /// </summary>
        /// <param name="channels">栏目列表</param>
        /// <param name="iResource">资源对象</param>
        public AddRssChannel(ChannelCollection channels, ResourceInterface iResource)
        {
            this.channels = channels;
            ndResource = iResource;
            InitializeComponent();
            // The close button only closes the form and never sets DialogResult to OK, so a caller
            // can tell it apart from a completed save.
            btn_close.Click += delegate { this.Close(); };
        }
        /// <summary>
        /// Add mode with prefilled name and address. IsEdit stays false, so InitControls leaves
        /// these texts alone and OK still adds a new channel.
        /// </summary>
        public AddRssChannel(ChannelCollection channels, ResourceInterface iResource, string channelName, string link)
        {
            this.channels = channels;
            ndResource = iResource;
            InitializeComponent();
            txtChannelName.Text = channelName;
            txtRssLink.Text = link;
            btn_close.Click += delegate { this.Close(); };
        }
        /// <summary>
        /// 编辑栏目构造函数
        /// </summary>
        /// <param name="channels">栏目列表</param>
        /// <param name="channel">栏目</param>
        /// <param name="iResource">资源对象</param>
        public AddRssChannel(ChannelCollection channels, Channel channel, ResourceInterface iResource)
        {
            this.channels = channels;
            ndResource = iResource;
            this.channel = channel;
            this.IsEdit = true;
            InitializeComponent();
            btn_close.Click += delegate { this.Close(); };
        }

        /// <summary>
        /// 初始化控件
        /// </summary>
        protected override void InitControls()
        {
            base.InitControls();
            if (IsEdit)
            {
                // Safe to read channel here only because IsEdit is set solely by the constructor
                // that also sets channel.
                txtChannelName.Text = channel.Title;
                txtRssLink.Text = channel.Link;
            }           
        }
        /// <summary>
        /// 设置资源文字
        /// </summary>
        protected override void SetInterface()
        {
            base.SetInterface();
            // Replaces the "#"-prefixed designer captions with localized strings looked up by key
            // from ndResource.
            btn_ok.ndText = ndResource.Language.GetString("Common.Button.OK");
            btn_exit.ndText = ndResource.Language.GetString("Common.Button.Exit");
            this.ndLabel1.Text = ndResource.Language.GetString("RssNews.Label.ChannelName");
            this.ndLabel2.Text = ndResource.Language.GetString("RssNews.Label.RssAddress");
            this.Text = ndResource.Language.GetString("RssNews.Button.AddChannel");
        }
        #region 功能管理
        #region IFunction 成员

        /// <summary>
        /// 功能是否可用
        /// </summary>
        public override bool IsUseable()
        {
            
            return false;
        }
        #endregion
        #endregion
        /// <summary>
        /// 窗体关闭前处理
        /// </summary>
        /// <param name="e"></param>
        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            base.OnFormClosed(e);
            
        }
        #region IFunction 成员

        /// <summary>
        /// 功能图标
        /// </summary>
        public Image FunctionIcon
        {
            get { return null; }
        }

        /// <summary>
        /// 功能注解
        /// </summary>
        public string FunctionInfo
        {
            get { return ""; }
        }


        /// <summary>
        /// 功能名称
        /// </summary>
        public string FunctionText
        {
            get
            {
                return "";
            }
        }

        /// <summary>
        /// 功能是否需要模式对话框显示
        /// </summary>
        public bool Model
        {
            get { return false; }
        }

        /// <summary>
        /// 功能是否唯一实例
        /// </summary>
        public bool SingleInstance
        {
            get { return true; }
        }

        /// <summary>
        /// 功能是否需要设备连接正常
        /// </summary>
        public bool CheckiPhoneConnected
        {
            get { return true; }
        }
        #endregion
        /// <summary>
        /// 确定
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (channels == null)
            {
                Close();
                return;
            }
            string name = txtChannelName.Text.Trim();
            string uri = txtRssLink.Text.Trim();
            // The check runs on trimmed text, so a name made only of spaces is rejected too.
            if (name == string.Empty)
            {
                MessageBox.Show(ndResource.Language.GetString("RssNews.Message.NoEmptyName"), ndResource.Language.GetString("Common.Message.Info"),
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Accepts any address that starts with one or more letters followed by "://", and
            // checks nothing after the scheme; an address that begins directly with a host name
            // and has no scheme fails.
            Regex http = new Regex(@"^[a-zA-Z]+://.*$", RegexOptions.IgnoreCase);
            if (!http.IsMatch(uri))
            {
                MessageBox.Show(ndResource.Language.GetString("RssNews.Message.NotRssAddress"), ndResource.Language.GetString("Common.Message.Info"),
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            BookedChannelManage manager = new BookedChannelManage();
            if (!IsEdit)
            {
                // Title matching is exact and case-sensitive against the trimmed name, and the
                // first duplicate stops the save with a message.
                for (int i = 0; i < channels.Count; i++)
                {
                    if (name == channels[i].Title)
                    {
                        MessageBox.Show(ndResource.Language.GetString("RssNews.Message.RssExist"), ndResource.Language.GetString("Common.Message.Info"),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                }
                // The collection goes by ref, so the manager may replace the reference this dialog
                // holds.
                manager.AddChannel(ref channels, name, uri);
            }
            else
            {
                for (int i = 0; i < channels.Count; i++)
                {
                    // A match is ignored when the name equals the edited channel's current title.
                    // For example, saving channel "A" unchanged passes, but renaming it to "B"
                    // while another channel is titled "B" is rejected.
                    if (name == channels[i].Title && name != channel.Title)
                    {
                        MessageBox.Show(ndResource.Language.GetString("RssNews.Message.RssExist"), ndResource.Language.GetString("Common.Message.Info"),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                }
                manager.EditChannel(ref channels, ref channel, name, uri);
            }
            // Setting OK before Close is how a ShowDialog caller learns that the collection was
            // changed.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btn_exit_Click(object sender, EventArgs e)
        {
            // Cancel tells the caller that nothing was saved.
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}

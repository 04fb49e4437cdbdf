namespace PriviZo.Functions.RssNews
{
    partial class AddRssChannel
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddRssChannel));
            this.btn_close = new PriviZo.Windows.Controls.ndButton();
            this.btn_ok = new PriviZo.Windows.Controls.ndButton();
            this.btn_exit = new PriviZo.Windows.Controls.ndButton();
            this.txtRssLink = new System.Windows.Forms.TextBox();
            this.txtChannelName = new System.Windows.Forms.TextBox();
            this.ndLabel1 = new PriviZo.Windows.Controls.ndLabel();
            this.ndLabel2 = new PriviZo.Windows.Controls.ndLabel();
            ((System.ComponentModel.ISupportInitialize)(this.btn_close)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btn_ok)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btn_exit)).BeginInit();
            this.SuspendLayout();
            // 
            // btn_close
            // 
            this.btn_close.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_close.BackColor = System.Drawing.Color.Transparent;
            this.btn_close.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_close.Location = new System.Drawing.Point(366, 8);
            this.btn_close.Name = "btn_close";
            this.btn_close.ndAutoSize = false;
            this.btn_close.ndIconHoldPlace = true;
            this.btn_close.ndIconImage = null;
            this.btn_close.ndIconImageAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_close.ndIconMore = false;
            this.btn_close.ndImageMouseDown = global::PriviZo.Functions.RssNews.Properties.Resources.close_d;
            this.btn_close.ndImageMouseHover = global::PriviZo.Functions.RssNews.Properties.Resources.close_h;
            this.btn_close.ndImageMouseLeave = global::PriviZo.Functions.RssNews.Properties.Resources.close;
            this.btn_close.ndShowToolTipOnButton = false;
            this.btn_close.ndSplit = "3,3,3,3";
            this.btn_close.ndText = "";
            this.btn_close.ndTextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_close.ndTextColor = System.Drawing.Color.White;
            this.btn_close.ndTextFont = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_close.ndToolTip = "";
            this.btn_close.ndToolTipColor = System.Drawing.Color.FromArgb(((int)(((byte)(122)))), ((int)(((byte)(117)))), ((int)(((byte)(117)))));
            this.btn_close.ndToolTipFont = new System.Drawing.Font("宋体", 9F);
            this.btn_close.Size = new System.Drawing.Size(21, 21);
            this.btn_close.TabIndex = 2;
            this.btn_close.TabStop = false;
            // 
            // btn_ok
            // 
            this.btn_ok.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_ok.BackColor = System.Drawing.Color.Transparent;
            this.btn_ok.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_ok.Location = new System.Drawing.Point(227, 175);
            this.btn_ok.Name = "btn_ok";
            this.btn_ok.ndAutoSize = false;
            this.btn_ok.ndIconHoldPlace = true;
            this.btn_ok.ndIconImage = null;
            this.btn_ok.ndIconImageAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_ok.ndIconMore = false;
            this.btn_ok.ndImageMouseDown = global::PriviZo.Functions.RssNews.Properties.Resources.btn_d;
            this.btn_ok.ndImageMouseHover = global::PriviZo.Functions.RssNews.Properties.Resources.btn_h;
            this.btn_ok.ndImageMouseLeave = global::PriviZo.Functions.RssNews.Properties.Resources.btn;
            this.btn_ok.ndShowToolTipOnButton = false;
            this.btn_ok.ndSplit = "3,3,3,3";
            this.btn_ok.ndText = "#确定";
            this.btn_ok.ndTextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_ok.ndTextColor = System.Drawing.Color.White;
            this.btn_ok.ndTextFont = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_ok.ndToolTip = "";
            this.btn_ok.ndToolTipColor = System.Drawing.Color.FromArgb(((int)(((byte)(122)))), ((int)(((byte)(117)))), ((int)(((byte)(117)))));
            this.btn_ok.ndToolTipFont = new System.Drawing.Font("宋体", 9F);
            this.btn_ok.Size = new System.Drawing.Size(73, 26);
            this.btn_ok.TabIndex = 86;
            this.btn_ok.TabStop = false;
            this.btn_ok.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btn_exit
            // 
            this.btn_exit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_exit.BackColor = System.Drawing.Color.Transparent;
            this.btn_exit.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_exit.Location = new System.Drawing.Point(306, 175);
            this.btn_exit.Name = "btn_exit";
            this.btn_exit.ndAutoSize = false;
            this.btn_exit.ndIconHoldPlace = true;
            this.btn_exit.ndIconImage = null;
            this.btn_exit.ndIconImageAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_exit.ndIconMore = false;
            this.btn_exit.ndImageMouseDown = global::PriviZo.Functions.RssNews.Properties.Resources.btn_d;
            this.btn_exit.ndImageMouseHover = global::PriviZo.Functions.RssNews.Properties.Resources.btn_h;
            this.btn_exit.ndImageMouseLeave = global::PriviZo.Functions.RssNews.Properties.Resources.btn;
            this.btn_exit.ndShowToolTipOnButton = false;
            this.btn_exit.ndSplit = "3,3,3,3";
            this.btn_exit.ndText = "#关闭";
            this.btn_exit.ndTextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.btn_exit.ndTextColor = System.Drawing.Color.White;
            this.btn_exit.ndTextFont = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_exit.ndToolTip = "";
            this.btn_exit.ndToolTipColor = System.Drawing.Color.FromArgb(((int)(((byte)(122)))), ((int)(((byte)(117)))), ((int)(((byte)(117)))));
            this.btn_exit.ndToolTipFont = new System.Drawing.Font("宋体", 9F);
            this.btn_exit.Size = new System.Drawing.Size(73, 26);
            this.btn_exit.TabIndex = 85;
            this.btn_exit.TabStop = false;
            this.btn_exit.Click += new System.EventHandler(this.btn_exit_Click);
            // 
            // txtRssLink
            // 
            this.txtRssLink.ImeMode = System.Windows.Forms.ImeMode.Hangul;
            this.txtRssLink.Location = new System.Drawing.Point(115, 117);
            this.txtRssLink.Name = "txtRssLink";
            this.txtRssLink.Size = new System.Drawing.Size(253, 21);
            this.txtRssLink.TabIndex = 94;
            // 
            // txtChannelName
            // 
            this.txtChannelName.ImeMode = System.Windows.Forms.ImeMode.Hangul;
            this.txtChannelName.Location = new System.Drawing.Point(115, 77);
            this.txtChannelName.Name = "txtChannelName";
            this.txtChannelName.Size = new System.Drawing.Size(253, 21);
            this.txtChannelName.TabIndex = 93;
            // 
            // ndLabel1
            // 
            this.ndLabel1.BackColor = System.Drawing.Color.Transparent;
            this.ndLabel1.Location = new System.Drawing.Point(21, 77);
            this.ndLabel1.Name = "ndLabel1";
            this.ndLabel1.ndAutoSize = false;
            this.ndLabel1.ndHideImage = false;
            this.ndLabel1.ndIconImage = null;
            this.ndLabel1.ndIconImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.ndLabel1.ndShadow = false;
            this.ndLabel1.Size = new System.Drawing.Size(85, 19);
            this.ndLabel1.TabIndex = 95;
            this.ndLabel1.Text = "#频道名称";
            this.ndLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ndLabel2
            // 
            this.ndLabel2.BackColor = System.Drawing.Color.Transparent;
            this.ndLabel2.Location = new System.Drawing.Point(21, 117);
            this.ndLabel2.Name = "ndLabel2";
            this.ndLabel2.ndAutoSize = false;
            this.ndLabel2.ndHideImage = false;
            this.ndLabel2.ndIconImage = null;
            this.ndLabel2.ndIconImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.ndLabel2.ndShadow = false;
            this.ndLabel2.Size = new System.Drawing.Size(85, 19);
            this.ndLabel2.TabIndex = 96;
            this.ndLabel2.Text = "#Rss地址";
            this.ndLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // AddRssChannel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.ClientSize = new System.Drawing.Size(395, 211);
            this.Controls.Add(this.ndLabel2);
            this.Controls.Add(this.ndLabel1);
            this.Controls.Add(this.txtRssLink);
            this.Controls.Add(this.txtChannelName);
            this.Controls.Add(this.btn_ok);
            this.Controls.Add(this.btn_exit);
            this.Controls.Add(this.btn_close);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(160, 115);
            this.Name = "AddRssChannel";
            this.ndGuiBackground = global::PriviZo.Functions.RssNews.Properties.Resources.background_white;
            this.ndSplit = "140,60,20,55";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "#添加栏目";
            ((System.ComponentModel.ISupportInitialize)(this.btn_close)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btn_ok)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btn_exit)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private PriviZo.Windows.Controls.ndButton btn_close;
        private PriviZo.Windows.Controls.ndButton btn_ok;
        private PriviZo.Windows.Controls.ndButton btn_exit;
        private System.Windows.Forms.TextBox txtRssLink;
        private System.Windows.Forms.TextBox txtChannelName;
        private PriviZo.Windows.Controls.ndLabel ndLabel1;
        private PriviZo.Windows.Controls.ndLabel ndLabel2;
    }
}

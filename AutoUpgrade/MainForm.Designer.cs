#region 命名空间

using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

#endregion

namespace AutoUpdater2
{
    partial class MainForm
    {
        #region 界面控件声明
        private NotifyIcon notifyIcon1;
        private IContainer components;
        private PictureBox ctlPicBanner;
        private Button btnNow;
        private Button btnCancel;
        private LinkLabel linkSinaTalk;
        private Label lblSinaTalk;
        private ProgressBar progressBar1;
        private Label lblProgress;
        private Label lblTip;
        private WebBrowser webBrowser1;
        private Panel panel1;
        private LinkLabel linkLabel1;
        #endregion
        #region 界面初始化

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.notifyIcon1 = new System.Windows.Forms.NotifyIcon(this.components);
            this.ctlPicBanner = new System.Windows.Forms.PictureBox();
            this.btnNow = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.linkSinaTalk = new System.Windows.Forms.LinkLabel();
            this.lblSinaTalk = new System.Windows.Forms.Label();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.lblProgress = new System.Windows.Forms.Label();
            this.lblTip = new System.Windows.Forms.Label();
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.panel1 = new System.Windows.Forms.Panel();
            this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            ((System.ComponentModel.ISupportInitialize)(this.ctlPicBanner)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // notifyIcon1
            // 
            this.notifyIcon1.Icon = ((System.Drawing.Icon)(resources.GetObject("notifyIcon1.Icon")));
            this.notifyIcon1.Text = "notifyIcon1";
            this.notifyIcon1.DoubleClick += new System.EventHandler(this.notifyIcon1_DoubleClick);
            // 
            // ctlPicBanner
            // 
            this.ctlPicBanner.Image = global::AutoUpgrade.Properties.Resources.banner;
            this.ctlPicBanner.Location = new System.Drawing.Point(-1, 0);
            this.ctlPicBanner.Name = "ctlPicBanner";
            this.ctlPicBanner.Size = new System.Drawing.Size(556, 82);
            this.ctlPicBanner.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.ctlPicBanner.TabIndex = 0;
            this.ctlPicBanner.TabStop = false;
            // 
            // btnNow
            // 
            this.btnNow.Enabled = false;
            this.btnNow.Location = new System.Drawing.Point(387, 399);
            this.btnNow.Name = "btnNow";
            this.btnNow.Size = new System.Drawing.Size(75, 23);
            this.btnNow.TabIndex = 1;
            this.btnNow.Text = "立刻更新";
            this.btnNow.UseVisualStyleBackColor = true;
            this.btnNow.Click += new System.EventHandler(this.btnNow_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Enabled = false;
            this.btnCancel.Location = new System.Drawing.Point(468, 399);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "暂不更新";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // linkSinaTalk
            // 
            this.linkSinaTalk.AutoSize = true;
            this.linkSinaTalk.Location = new System.Drawing.Point(12, 415);
            this.linkSinaTalk.Name = "linkSinaTalk";
            this.linkSinaTalk.Size = new System.Drawing.Size(197, 12);
            this.linkSinaTalk.TabIndex = 3;
            this.linkSinaTalk.TabStop = true;
            this.linkSinaTalk.Text = "http://t.sina.com.cn/nebulamanager";
            this.linkSinaTalk.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkSinaTalk_LinkClicked);
            // 
            // lblSinaTalk
            // 
            this.lblSinaTalk.AutoSize = true;
            this.lblSinaTalk.Location = new System.Drawing.Point(12, 399);
            this.lblSinaTalk.Name = "lblSinaTalk";
            this.lblSinaTalk.Size = new System.Drawing.Size(305, 12);
            this.lblSinaTalk.TabIndex = 4;
            this.lblSinaTalk.Text = "星云管家新浪微博已开通，有啥意见就来告诉我们吧！";
            // 
            // progressBar1
            // 
            this.progressBar1.Location = new System.Drawing.Point(14, 365);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(529, 23);
            this.progressBar1.TabIndex = 5;
            // 
            // lblProgress
            // 
            this.lblProgress.AutoSize = true;
            this.lblProgress.Location = new System.Drawing.Point(12, 346);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(77, 12);
            this.lblProgress.TabIndex = 4;
            this.lblProgress.Text = "正在检查更新";
            // 
            // lblTip
            // 
            this.lblTip.AutoSize = true;
            this.lblTip.Location = new System.Drawing.Point(12, 92);
            this.lblTip.Name = "lblTip";
            this.lblTip.Size = new System.Drawing.Size(89, 12);
            this.lblTip.TabIndex = 4;
            this.lblTip.Text = "检查助手新版本";
            // 
            // webBrowser1
            // 
            this.webBrowser1.AllowWebBrowserDrop = false;
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser1.Location = new System.Drawing.Point(14, 3);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(529, 224);
            this.webBrowser1.TabIndex = 6;
            this.webBrowser1.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webBrowser1_DocumentCompleted);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.webBrowser1);
            this.panel1.Location = new System.Drawing.Point(0, 109);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(555, 230);
            this.panel1.TabIndex = 7;
            // 
            // linkLabel1
            // 
            this.linkLabel1.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.linkLabel1.AutoSize = true;
            this.linkLabel1.Location = new System.Drawing.Point(406, 350);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.Size = new System.Drawing.Size(137, 12);
            this.linkLabel1.TabIndex = 3;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "直接从网站下载最新版本";
            this.linkLabel1.Visible = false;
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(555, 432);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.lblTip);
            this.Controls.Add(this.progressBar1);
            this.Controls.Add(this.lblProgress);
            this.Controls.Add(this.lblSinaTalk);
            this.Controls.Add(this.linkLabel1);
            this.Controls.Add(this.linkSinaTalk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnNow);
            this.Controls.Add(this.ctlPicBanner);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.Opacity = 0;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "星云管家更新程序";
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.SizeChanged += new System.EventHandler(this.MainForm_SizeChanged);
            this.Shown += new System.EventHandler(this.MainForm_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.ctlPicBanner)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}

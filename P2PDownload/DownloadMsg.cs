namespace P2PDownload
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Timers;
    using System.Windows.Forms;

    /// <summary>
    /// 用于接收Dll传递过来的下载进度状态信息
    /// </summary>
    public class DownloadMsg : Form
    {
        private DoDownloadHandler _onDownloadHandler;
        private DownloadInfo _downInfo;
        private int _downFlag;
        private System.Windows.Forms.Timer timer;

        /// <summary>
        /// 下载回调事件
        /// </summary>
        public event DoDownloadHandler OnDownloadHandler
        {
            // Subscribers are only invoked from timer_Tick, with the last received DownloadInfo
            // and flag.
            add { _onDownloadHandler += value; }
            remove { _onDownloadHandler -= value; }
        }
        private string msgFormName = "DownloadMsg";
        private IContainer components = null;

        /// <summary>
        /// 初始化
        /// </summary>
        public DownloadMsg()
        {
            this.InitializeComponent();
            this._downInfo = new DownloadInfo();
            this.timer = new System.Windows.Forms.Timer();
            // A Forms timer ticks on the UI thread, so subscribers always run there.
            timer.Interval = 10;
            timer.Tick += new EventHandler(timer_Tick);
            timer.Enabled = false;
        }

        /// <summary>
        /// 带消息名称参数的构造函数
        /// </summary>
        /// <param name="msgName">消息名称</param>
        public DownloadMsg(string msgName)
        {
            // This must come before InitializeComponent, which copies msgFormName into Name and
            // Text.
            this.msgFormName = msgName;
            this.InitializeComponent();
            this._downInfo = new DownloadInfo();
            this.timer = new System.Windows.Forms.Timer();
            this.timer.Interval = 10;
            this.timer.Tick += new System.EventHandler(this.timer_Tick);
            this.timer.Enabled = false;
        }

        /// <summary>
        /// 定时器激活函数
        /// </summary>
        /// <param name="sender">发送者</param>
        /// <param name="e">事件参数</param>
        private void timer_Tick(object sender, System.EventArgs e)
        {
            // Stopping first makes the timer fire once per start. Messages that arrive before the
            // tick only overwrite _downInfo, so several updates within 10 ms produce one callback
            // with the latest values.
            this.timer.Stop();
            if (this._onDownloadHandler != null)
            {
                this._onDownloadHandler(_downInfo, _downFlag);
            }
        }

        /// <summary>
        /// 定时器更新时候触发,将中断恢复到工作线程中进度状态更新
        /// </summary>
        /// <param name="sender">发送者</param>
        /// <param name="e">事件参数</param>
        void timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            this.timer.Stop();
            if (this._onDownloadHandler != null)
            {
                this._onDownloadHandler(_downInfo, _downFlag);
            }
        }

        /// <summary>
        /// windows消息处理进程
        /// 通过windows通信机制获取在另一个线程里面执行的下载线程的进度状态信息
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            // Only WM_DOWNMESSAGE with a non-zero WParam and an LParam of DOWN_FLAG is read.
            // WParam is treated as a pointer to a DownloadInfo and copied out at once. Subscribers
            // are called later from the timer, not inside WndProc. Every message still reaches
            // base.WndProc.
            if (m.Msg == P2PInvoker.WM_DOWNMESSAGE)
            {
                //当窗口参数和lp参数都不为0，且lp参数等于保留参数的的时候
                if (m.WParam != IntPtr.Zero && m.LParam.ToInt32() == P2PInvoker.DOWN_FLAG)
                {
                    //分析结构体参数
                    _downInfo = ((DownloadInfo)Marshal.PtrToStructure(m.WParam, typeof(DownloadInfo)));
                    //从lp参数中获取下载结果错误代码
                    _downFlag = m.LParam.ToInt32();
                    //启动定时器
                    this.timer.Start();
                }
            }
            //再次调用基础函数
            base.WndProc(ref m);
        }

        /// <summary>
        /// 显示窗体时不激活该窗体
        /// </summary>
        protected override bool ShowWithoutActivation
        {
            get
            {
                // Showing this hidden message window never takes focus from the application's
                // other windows.
                return true;
            }
        }

        /// <summary>
        /// 界面释放函数
        /// </summary>
        /// <param name="disposing">布尔值,是否释放</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// 界面部件初始化
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.None;
            base.ClientSize = new Size(0, 0);
            base.FormBorderStyle = FormBorderStyle.None;
            base.Name = this.msgFormName;
            base.ShowInTaskbar = false;
            base.StartPosition = FormStartPosition.Manual;
            this.Location = new Point(-2000, -2000);
            this.Text = this.msgFormName;
            this.ResumeLayout(false);
        }
    }
}

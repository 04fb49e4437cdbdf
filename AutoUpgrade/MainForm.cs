/*
 * Drives one update run: the form loads an embedded HTML page describing the updates, hides
 * itself, and once start-up is over asks Updater to check for updates. Updater reports back
 * through UpdateEvent, and UpdaterEventHander moves each event onto the UI thread through the
 * SynchronizationContext captured in Load. Two fields hold the shared state: m_eOperation decides
 * what a finished download leads to, and m_bCanClose decides whether closing the window really
 * exits or turns into a background download with a tray icon. Load must run before the check
 * starts, because the captured context is what marshals the events.
 */
#region 编译命名空间指令

using System;
using System.IO;
using System.Text;
using System.Reflection;
using System.Diagnostics;
using System.Windows.Forms;
using System.Security.Cryptography;
using AutoUpgrade.Properties;

#endregion

namespace AutoUpdater2
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Starts as UPDATENOW, becomes NONE when a check finds updates, DOWN_AND_EXIT when the
        /// user closes with updates pending, and SELF_UPDATE before handing over to the launcher;
        /// read by FormClosing and by the DOWNLOAD_FINISHED case.
        /// </summary>
        private OPERATION m_eOperation;
        /// <summary>
        /// While false, FormClosing cancels every close except a Windows shutdown; once true,
        /// closing goes through and may restart the main program.
        /// </summary>
        private bool m_bCanClose;
        private Updater m_updater;
        /// <summary>
        /// Same signature as UpdaterEventHander, so a call from a worker thread can be
        /// re-dispatched to it.
        /// </summary>
        private delegate void DelegateStandardPattern(object sender, UpdateEventArgs args);
        /// <summary>
        /// Null until webBrowser1 finishes loading; UpdateWebBrwoser1 does nothing while it is
        /// null.
        /// </summary>
        private HtmlDocument m_doc;
        private System.Threading.SynchronizationContext m_context;

        private enum OPERATION
        {
            NONE,       //当前没有任何操作
            UPDATENOW,  //立刻开始升级
            DOWN_AND_EXIT,//下载新版，然后退出
            SELF_UPDATE,  //升级自己
        }

        #region 构造函数

        public MainForm()
        {
            m_doc = null;
            // While UPDATENOW and not closable, FormClosing refuses to close, so the window can't
            // be dismissed during the initial check.
            m_eOperation = OPERATION.UPDATENOW;//使用自动模式
            m_updater = new Updater();
            // Subscribed before the form exists; events only start after StartCheck calls
            // CheckUpdate.
            m_updater.UpdateEvent += new Updater.UpdateEventHander(UpdaterEventHander);
            m_bCanClose = false;
            InitializeComponent();
        }
        #endregion

        #region 系统消息
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }
        #endregion
        #region 其他默认界面操作
        private void MainForm_Load(object sender, EventArgs e)
        {
            // Mono raises Load again each time the form's handle is rebuilt (ShowInTaskbar changes).
            Load -= MainForm_Load;
            Assembly asm = Assembly.GetExecutingAssembly();
            // The resource name is the assembly name plus ".UpdateInfo.htm", e.g. an assembly
            // named AutoUpgrade gives "AutoUpgrade.UpdateInfo.htm"; assigning the stream later
            // raises DocumentCompleted, which sets m_doc.
            Stream htmlStream = asm.GetManifestResourceStream(asm.GetName().Name + ".UpdateInfo.htm");
            webBrowser1.DocumentStream = htmlStream;
            FolderUtility.CheckFolder();
            // Captured here, on the UI thread; UpdaterEventHander needs it non-null whenever an
            // event arrives from another thread.
            m_context = System.Threading.SynchronizationContext.Current;
            ShowForm(false);
        }

        private void MainForm_Shown(object sender, EventArgs e)
        {
            // With the "check" argument the window stays hidden while checking. The process then
            // quits on its own if nothing is found or an error occurs.
            // Mono raises Shown again when this handler shows the form; the check starts once, when the
            // start-up's window events are handled: a check that fails at once closes the form.
            Shown -= MainForm_Shown;
            // Visible unless some command-line argument equals "check", compared
            // case-insensitively.
            ShowForm(!CheckCmd("check"));
            // Idle fires after the pending window messages are handled; StartCheck unhooks itself
            // first, so CheckUpdate runs once.
            Application.Idle += StartCheck;
        }

        private void StartCheck(object sender, EventArgs e)
        {
            Application.Idle -= StartCheck;
            m_updater.CheckUpdate();
        }

        private void MainForm_SizeChanged(object sender, EventArgs e)
        {
            // Minimizing hides the window entirely; it comes back through a double-click on the
            // tray icon.
            if (WindowState == FormWindowState.Minimized)
                ShowForm(false);
        }

        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // On shutdown the close always proceeds and the main program is not started; detaching
            // the handler keeps late Updater events away from the closing form.
            if (e.CloseReason == CloseReason.WindowsShutDown)
            {
                m_updater.UpdateEvent = null;//取消事件监听
                notifyIcon1.Visible = false;//隐藏图标
                return;
            }
            if (m_bCanClose)
            {
                m_updater.UpdateEvent = null;

                notifyIcon1.Visible = false;
                // The main program is restarted unless a self-update hands over to the launcher,
                // CheckProcess(false) reports it already running, or its file is missing.
                if (m_eOperation != OPERATION.SELF_UPDATE
                && !Program.CheckProcess(false)
                && File.Exists(Program.GetMainApp()))
                    Process.Start(Program.GetMainApp());
            }
            else
            {
                if (OPERATION.UPDATENOW == m_eOperation)
                {
                    e.Cancel = true;
                    return;
                }
                else
                {
                    // Closing with updates pending becomes a background download: the window
                    // hides, the tray icon appears, and DOWN_AND_EXIT makes DOWNLOAD_FINISHED
                    // close the form when the files arrive.
                    e.Cancel = true;
                    ShowForm(false);
                    notifyIcon1.Visible = true;
                    m_updater.PrepareUpdate();
                    m_eOperation = OPERATION.DOWN_AND_EXIT;
                    if (!Program.CheckProcess(false)
                    && File.Exists(Program.GetMainApp()))
                        Process.Start(Program.GetMainApp());
                }
            }
        }

        private bool CheckCmd(string strCmd)
        {
            // Element 0 is the program path and is compared as well.
            string[] cmds = Environment.GetCommandLineArgs();
            foreach (string cmd in cmds)
                if (cmd.ToLower().Equals(strCmd.ToLower()))
                    return true;
            return false;

        }

        /// <summary>
        /// The designer sets Opacity to 0 so nothing flashes at start-up; WinForms clamps the 100
        /// to 1.0, i.e. fully opaque. Hiding clears the taskbar button before hiding and
        /// minimizing.
        /// </summary>
        private void ShowForm(bool bShow)
        {
            if (bShow)
            {
                WindowState = FormWindowState.Normal;
                Show();
                ShowInTaskbar = true;
                Opacity = 100;
                CenterToScreen();
                BringToFront();
            }
            else
            {
                ShowInTaskbar = false;
                Hide();
                WindowState = FormWindowState.Minimized;
            }
        }
        #endregion
        /// <summary>
        /// Called only after a download finishes in UPDATENOW mode. If the main program is running,
        /// Cancel makes the form closable and quits; FormClosing then skips the restart because
        /// CheckProcess(false) still reports it running.
        /// </summary>
        private void DoUpdate()
        {
            ShowForm(true);
            if (Program.CheckProcess(false))
            {
                if (DialogResult.Cancel == MessageBox.Show(this, "警告\r\n========================================\r\n\r\n更新程序检测到 星云管家 正在运行！\r\n\r\n更新过程需要关闭 星云管家 才能继续进行，请保存正在进行的操作！\r\n\r\n========================================\r\n点击“确定”继续更新，点击“取消”退出更新程序。", "警告", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning))
                {
                    m_bCanClose = true;
                    Close();
                    return;
                }
            }
            Program.CheckProcess(true);
            m_updater.DoUpdate();
        }

        /// <summary>
        /// Replaces the first declaration starting with "key:" and rejoins with ';'. Example: style
        /// "display:none" with key "display" and value "inline" becomes "display:inline". When no
        /// declaration matches, nothing is added.
        /// </summary>
        private void SetHtmlElementStyle(HtmlElement el, string key, string value)
        {
            if (el == null)
                return;
            string[] styles = null;

            if (el.Style != null)
                styles = el.Style.ToLower().Split(';');
            else
                styles = new string[1] { key + ":" + value };

            for (int i = 0; i < styles.Length; i++)
            {
                if (styles[i].StartsWith(key.ToLower() + ":"))
                {
                    styles[i] = key + ":" + value;
                    break;
                }
            }
            StringBuilder sb = new StringBuilder();
            foreach (string s in styles)
                sb.Append(s + ";");
            el.Style = sb.ToString().TrimEnd(';');
        }

        private void UpdateLabelTip()
        {
            // The text uses Count, which can differ from the sum of the two counts depending on
            // NeedInstallOpt.
            if (m_updater.MustCount > 0 || m_updater.OptionalCount > 0)
                lblTip.Text = string.Format("发现助手新版本！ 共有{0}个文件将被更新", m_updater.Count);
            else
                lblTip.Text = "未检测到更新";
        }
        private void UpdateWebBrwoser1()
        {
            // Fills the mandatory and optional sections, including their history HTML, and shows
            // only the sections that have files; btnNow is enabled only for mandatory files.
            if (m_doc != null)
            {
                if (m_updater.MustCount > 0)
                {
                    m_doc.GetElementById("ver_must").InnerText = m_updater.NewVer;
                    m_doc.GetElementById("size_must").InnerText = m_updater.MustCount.ToString();
                    m_doc.GetElementById("content_must").InnerHtml = m_updater.History;
                    btnNow.Enabled = true;
                }
                if (m_updater.OptionalCount > 0)
                {
                    m_doc.GetElementById("ver").InnerText = m_updater.NewOptVer;
                    m_doc.GetElementById("size").InnerText = m_updater.OptionalCount.ToString();
                    m_doc.GetElementById("content").InnerHtml = m_updater.OptHistory;
                }
                SetHtmlElementStyle(m_doc.GetElementById("must"), "display", m_updater.MustCount > 0 ? "inline" : "none");
                SetHtmlElementStyle(m_doc.GetElementById("optional"), "display", m_updater.OptionalCount > 0 ? "inline" : "none");

            }
        }
        #region 主界面

        private void btnNow_Click(object sender, EventArgs e)
        {
            // Switching to UPDATENOW makes DOWNLOAD_FINISHED install immediately; disabling panel1
            // freezes the optional checkbox during the download.
            m_eOperation = OPERATION.UPDATENOW;
            btnNow.Enabled = false;
            panel1.Enabled = false;
            m_updater.PrepareUpdate();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Exits directly only when nothing mandatory or selected is pending; otherwise
            // FormClosing turns the close into a background download.
            if (m_updater.MustCount <= 0 && !m_updater.NeedInstallOpt)
                m_bCanClose = true;
            Close();
        }

        private void notifyIcon1_DoubleClick(object sender, EventArgs e)
        {
            ShowForm(true);
        }
        private void linkSinaTalk_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start("http://t.sina.com.cn/nebulamanager");
        }
        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start("http://download.example/nebulamanager/");
        }

        private void webBrowser1_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // Loading may finish before or after the check, so the counts are filled here if
            // already known; unlike UpdateWebBrwoser1 this doesn't fill the history or enable
            // btnNow.
            m_doc = webBrowser1.Document;
            HtmlElement el = m_doc.GetElementById("cb");
            if (el != null && el.FirstChild != null)
            {
                // The first child of element "cb" is the optional-update checkbox; its clicks
                // update NeedInstallOpt.
                el.FirstChild.AttachEventHandler("onclick", new EventHandler(HtmlOptCBClick));
            }
            if (m_updater.MustCount > 0)
            {
                m_doc.GetElementById("ver_must").InnerText = m_updater.NewVer;
                m_doc.GetElementById("size_must").InnerText = m_updater.MustCount.ToString();
            }
            if (m_updater.OptionalCount > 0)
            {
                m_doc.GetElementById("ver").InnerText = m_updater.NewOptVer;
                m_doc.GetElementById("size").InnerText = m_updater.OptionalCount.ToString();
            }
            SetHtmlElementStyle(m_doc.GetElementById("must"), "display", m_updater.MustCount > 0 ? "inline" : "none");
            SetHtmlElementStyle(m_doc.GetElementById("optional"), "display", m_updater.OptionalCount > 0 ? "inline" : "none");
        }

        private void HtmlOptCBClick(object sender, EventArgs args)
        {
            HtmlElement el = webBrowser1.Document.GetElementById("cb");
            string strChecked = el.FirstChild.GetAttribute("CHECKED");
            // The attribute comes back as a string, so only "true" in any letter case selects the
            // optional files.
            m_updater.NeedInstallOpt = strChecked.ToLower() == "true";
            UpdateLabelTip();
            if (m_updater.Count > 0)
                btnNow.Enabled = true;
        }
        #endregion
        #region 事件处理

        private void UpdaterEventHander(object sender, UpdateEventArgs args)
        {
            if (InvokeRequired)
            {
                DelegateStandardPattern handler = new DelegateStandardPattern(UpdaterEventHander);
                // Mono recreates the form's handle when ShowInTaskbar changes, and Invoke fails while
                // there is none; the UI thread's context hands the event over through its own handle.
                m_context.Send(delegate { handler(sender, args); }, null);
                return;
            }
            switch (args.Type)
            {
                case EVENT_TYPE.SELF_UPGRADE: //自身升级
                    // Closable and SELF_UPDATE so FormClosing doesn't restart the main program;
                    // the launcher is started instead.
                    m_bCanClose = true;
                    m_eOperation = OPERATION.SELF_UPDATE;
                    Close();
                    if (File.Exists(FolderUtility.Launcher))
                        Process.Start(FolderUtility.Launcher);
                    return;
                case EVENT_TYPE.CHECKING_UPGRADE://检查更新
                case EVENT_TYPE.DOWNLOADING_FILE://下载文件
                case EVENT_TYPE.UPGRADING://升级
                    notifyIcon1.Text = args.ToString();
                    lblProgress.Text = args.ToString();
                    progressBar1.Minimum = 0;
                    // Maximum is set before Value, since a Value outside Minimum..Maximum would
                    // throw.
                    progressBar1.Maximum = args.Total;
                    progressBar1.Value = args.Finished;
                    if (args.Type == EVENT_TYPE.UPGRADING)
                        panel1.Enabled = false;
                    return;
                case EVENT_TYPE.ERROR://错误处理
                    UpdateLabelTip();
                    // In tray mode the error appears as a balloon and the window still opens
                    // below; in hidden check mode the process just quits.
                    if (notifyIcon1.Visible)
                    {
                        notifyIcon1.BalloonTipText = args.ToString();
                        notifyIcon1.ShowBalloonTip(2000);
                    }
                    else if (CheckCmd("check"))
                    {
                        m_bCanClose = true;
                        Close();
                        return;
                    }
                    lblProgress.Text = args.ToString();
                    // After an error the only way on is Exit or the download link; closing no
                    // longer starts a download.
                    m_bCanClose = true;
                    btnNow.Enabled = false;
                    btnCancel.Text = "退出";
                    btnCancel.Enabled = true;
                    linkLabel1.Visible = true;
                    ShowForm(true);
                    return;
                case EVENT_TYPE.CHECK_FINISHED:////检查完成
                    UpdateLabelTip();
                    lblProgress.Text = "更新检查完成";
                    // Nothing to update: in check mode the process quits, otherwise the window
                    // stays with its message.
                    if (m_updater.MustCount <= 0 && m_updater.OptionalCount <= 0)
                    {
                        m_bCanClose = true;
                        if (CheckCmd("check"))
                        {
                            Close();
                            return;
                        }
                    }
                    else
                    {
                        // NONE means a finished download waits for the user instead of installing.
                        m_eOperation = OPERATION.NONE;//设置状态使用非强制手动操作模式
                        notifyIcon1.Visible = true;//显示图标
                        notifyIcon1.BalloonTipText = "发现星云管家新版本,双击图标查看详情";
                        notifyIcon1.ShowBalloonTip(2000);
                        UpdateWebBrwoser1();
                        // Mandatory files alone start downloading at once; when optional files
                        // exist, the user chooses first and may cancel.
                        if (m_updater.MustCount > 0 && m_updater.OptionalCount <= 0)
                        {
                            m_updater.PrepareUpdate();
                        }
                        else
                        {
                            btnCancel.Enabled = true;
                        }
                        if (m_updater.Count > 0)
                            btnNow.Enabled = true;
                        ShowForm(true);
                    }
                    return;
                case EVENT_TYPE.DOWNLOAD_FINISHED:////下载完成
                    lblProgress.Text = "更新下载完成";
                    progressBar1.Value = progressBar1.Maximum;
                    // Example: the user closed the window after updates were found, so
                    // m_eOperation is DOWN_AND_EXIT and the form now closes, with FormClosing
                    // restarting the main program.
                    switch (m_eOperation)
                    {
                        case OPERATION.UPDATENOW:
                            btnNow.Enabled = false;
                            btnCancel.Enabled = false;
                            UpdateLabelTip();
                            UpdateWebBrwoser1();
                            DoUpdate();
                            return;                        
                        case OPERATION.DOWN_AND_EXIT:
                            m_bCanClose = true;
                            Close();
                            return;
                        default:
                            btnNow.Enabled = true;
                            ShowForm(true);
                            return;
                    }
                case EVENT_TYPE.UPGRADE_FINISHED://升级完成
                    lblProgress.Text = "升级完成";
                    progressBar1.Value = progressBar1.Maximum;
                    // Closing after the upgrade lets FormClosing restart the updated main program.
                    m_bCanClose = true;
                    Close();
                    return;
            }
        }

        #endregion

    }
   
}

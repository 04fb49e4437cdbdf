/*
 * Runs download tasks through the native P2P library. Tasks are kept in an ID-keyed list, with at
 * most three downloading at once and the rest queued. InitP2p must succeed first: it creates the
 * DownloadMsg window, whose handle goes to each native download so that progress messages return
 * to _msg_OnDownloadHandler. A task passes through DoDownload, DownloadFile and DoP2pDown, and its
 * result code reaches DoDownloadComplete. That method sets the final state, seeds finished files,
 * and starts the next queued task. The init flag, port and tick limit are static, so every
 * instance shares them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Threading;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Diagnostics;

namespace P2PDownload {
    /// <summary>
    /// 继承IP2pDownload接口。实现未来可扩充的IP2pDownload接口、增加比较方便的构造函数
    /// </summary>
    public class P2PDownload : IP2pDownload {
        /// <summary>
        /// p2p端口
        /// </summary>
        private static int ClientPort = 8910;

        /// <summary>
        /// 种子文件后缀名，当sdk自动分割种子文件之后文件名后会自动增加“.tq.dat”字符串
        /// </summary>
        private const string P2pExt = ".tq.dat";

        /// <summary>
        /// 是否已初始化
        /// </summary>
        private static bool _init = false;

        /// <summary>
        /// 种子文件路径。默认在程序跟目录下
        /// </summary>
        private string _seedPath = string.Empty;

        /// <summary>
        /// 服务器地址
        /// </summary>
        private string _serverUrl = "download.example";

        /// <summary>
        /// 最大做种心跳次数。做种超过一定时间会自动释放。
        /// </summary>
        private static int MaxSeedTicks = 600;

        /// <summary>
        /// 做种心跳包时间，单位：毫秒
        /// </summary>
        private const int SeedInterval = 5000;

        /// <summary>
        /// 做种列表
        /// </summary>
        private Dictionary<P2pTaskInfo, int> _p2pSeeds;

        /// <summary>
        /// Holds every task by ID, whether queued, downloading, paused, finished or failed. Only
        /// Delete removes entries.
        /// </summary>
        private Dictionary<int, P2pTaskInfo> _p2pList;

        /// <summary>
        /// Limit on tasks in the Downloading state at the same time. DoDownload and DoAssignP2pList
        /// both count against it.
        /// </summary>
        private int _maxListCount;

        /// <summary>
        /// Window handle given to NdP2PDown for progress messages. It stays zero until InitP2p
        /// shows the message window.
        /// </summary>
        private IntPtr _handleMsg;

        /// <summary>
        /// A WinForms timer raises Tick through the message loop of the thread that created it, so
        /// seeding expiry runs only while that loop pumps.
        /// </summary>
        private System.Windows.Forms.Timer _timer;

        private DownloadMsg _msg;

        /// <summary>
        /// The timer stays disabled until DoDownloadComplete adds the first seed. Seed files
        /// default to a P2PSeed folder under the application's startup path.
        /// </summary>
        public P2PDownload() {
            this._maxListCount = 3;
            this._handleMsg = IntPtr.Zero;

            this._timer = new System.Windows.Forms.Timer();
            this._timer.Interval = SeedInterval;
            this._timer.Tick += new EventHandler(_timer_Tick);
            this._timer.Enabled = false;

            this._p2pSeeds = new Dictionary<P2pTaskInfo, int>();
            this._p2pList = new Dictionary<int, P2pTaskInfo>();

            this._seedPath = Path.Combine(Application.StartupPath, "P2PSeed");
        }

        /// <summary>
        /// Runs the parameterless constructor first, then replaces its default seed path and server
        /// address.
        /// </summary>
        public P2PDownload(string seedPath, string serverUrl)
            : this() {
            this._seedPath = seedPath;
            this._serverUrl = serverUrl;
        }

        /// <summary>
        /// 做种定时器。释放长时间做种的P2P文件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _timer_Tick(object sender, EventArgs e) {
            // Keys are collected into two lists because the dictionary cannot be changed while it
            // is being enumerated. A seed added with count 0 reaches 599 on the 599th tick; on the
            // 600th tick 599 + 1 >= 600, so its seeding is stopped and it is removed. The timer
            // stops itself once no seeds remain.
            if (this._p2pSeeds == null || this._p2pSeeds.Count == 0) {
                this._timer.Stop();
            }
            else {
                List<P2pTaskInfo> removeList = new List<P2pTaskInfo>();
                List<P2pTaskInfo> itemChangeList = new List<P2pTaskInfo>();
                foreach (KeyValuePair<P2pTaskInfo, int> item in this._p2pSeeds) {
                    if (item.Value + 1 >= MaxSeedTicks) {
                        removeList.Add(item.Key);
                    }
                    else itemChangeList.Add(item.Key);
                }
                foreach (P2pTaskInfo item in itemChangeList) {
                    this._p2pSeeds[item] = this._p2pSeeds[item] + 1;
                }
                if (removeList.Count > 0) {
                    foreach (P2pTaskInfo item in removeList) {
                        this.StopSeed(item);
                        this._p2pSeeds.Remove(item);
                    }
                }
                if (this._p2pSeeds.Count == 0) this._timer.Stop();
            }
        }

        #region IP2pDownload Members

        public Dictionary<int, P2pTaskInfo> P2pList {
            get {
                return this._p2pList;
            }
        }

        /// <summary>
        /// 下载文件
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <returns>任务ID</returns>
        public int DownFile(int id) {
            // Restarts a task that is already in the list, such as a paused one, keeping its ID.
            // An unknown ID returns -1 and nothing is started.
            if (!this._p2pList.ContainsKey(id)) return -1;
            DoDownload(this._p2pList[id]);
            return id;
        }

        /// <summary>
        /// 下载文件
        /// </summary>
        /// <param name="info">P2p任务信息</param>
        /// <returns>任务ID</returns>
        public int DownFile(P2pTaskInfo info) {
            // Gives the new task the lowest free ID and sets IsSync true, which DownloadFile runs
            // on a background worker.
            int id = this.GenerateId();
            info.ID = id;
            info.IsSync = true;
            DoDownload(info);
            return id;
        }

        /// <summary>
        /// 下载文件
        /// </summary>
        /// <param name="info">P2p任务信息</param>
        /// <param name="isSync">是否采用同步加载方式</param>
        /// <returns>任务ID</returns>
        public int DownFile(P2pTaskInfo info, bool isSync) {
            // Same as the overload above, but the caller chooses between the background worker
            // (true) and a blocking call on the current thread (false).
            int id = this.GenerateId();
            info.ID = id;
            info.IsSync = isSync;
            DoDownload(info);
            return id;
        }


        /// <summary>
        /// 初始化P2p服务
        /// </summary>
        /// <returns></returns>
        public bool InitP2p() {
            // Uses the current ClientPort and keeps the default seeding limit.
            return InitP2p(string.Empty, P2PDownload.ClientPort, 0);
        }

        /// <summary>
        /// 初始化P2p服务
        /// </summary>
        /// <param name="seedTimes">做种时间（秒）。超过此时间会自动释放
        /// </param>
        /// <returns></returns>
        public bool InitP2p(int seedTimes) {
            return InitP2p(string.Empty, P2PDownload.ClientPort, seedTimes);
        }

        /// <summary>
        /// 初始化P2p服务
        /// </summary>
        /// <param name="msgName">消息名称。用于P2p进度消息通知</param>
        /// <returns></returns>
        public bool InitP2p(string msgName) {
            return InitP2p(msgName, P2PDownload.ClientPort, 0);
        }

        /// <summary>
        /// 初始化P2p服务
        /// </summary>
        /// <param name="msgName">消息名称。用于P2p进度消息通知</param>
        /// <returns></returns>
        public bool InitP2p(string msgName, int p2pPort) {
            return InitP2p(msgName, p2pPort, 0);
        }

        /// <summary>
        /// 初始化P2p服务
        /// </summary>
        /// <param name="msgName">消息名称。用于P2p进度消息通知</param>
        /// <param name="seedTimes">做种时间（秒）。超过此时间会自动释放
        /// </param>
        /// <returns></returns>
        public bool InitP2p(string msgName, int p2pPort, int seedTimes) {
            // Once initialised, it returns true at once and ignores all arguments. The message
            // window is created only when none exists, so DisposeP2p, which closes it, allows a
            // fresh one on the next call.
            if (P2PDownload._init) return true;
            Stopwatch watch = new Stopwatch();
            watch.Start();
            bool ret = false;
            // Converts seconds to 5-second ticks. Example: seedTimes 300 gives MaxSeedTicks 60.
            // Because MaxSeedTicks is static, this affects every instance.
            if (seedTimes > 0) MaxSeedTicks = seedTimes / 5;
            try {
                if (this._msg == null) {
                    if (!string.IsNullOrEmpty(msgName))
                        this._msg = new DownloadMsg(msgName);
                    else
                        this._msg = new DownloadMsg();
                    this._msg.OnDownloadHandler += new DoDownloadHandler(_msg_OnDownloadHandler);
                    // The window must be shown before its Handle is read, so that native progress
                    // messages have a target.
                    this._msg.Show();
                    this._handleMsg = this._msg.Handle;
                }

                int tempPort = p2pPort;
                ClientPort = p2pPort;
                // Steps by 2 from the requested port until a port with no listening TCP row is
                // found. For example, if 8910 is listening and 8912 is not, the library gets 8912.
                // A start of 60000 or more skips the search and uses the requested port as is.
                while (tempPort < 60000) {
                    if (!TcpHelper.CheckTcpInfo(tempPort, TcpHelper.MIB_TCP_STATE_LISTEN)) {
                        break;
                    }
                    tempPort += 2;
                }
                // Any exception here, including one from the TCP table read, makes the result
                // false, and _init stays unset.
                ret = P2PInvoker.NdP2PInit(this._serverUrl, tempPort, this._seedPath) > 0;
            }
            catch {
                ret = false;
            }
            if (ret) P2PDownload._init = true;
            double total = watch.ElapsedMilliseconds / 1000.0d;
            watch.Stop();
            // The logged port is ClientPort, meaning the requested port rather than the one passed
            // to NdP2PInit.
            Logger.Instance.Log(string.Format("初始化p2p，Port:{0}，耗时:{1}", P2PDownload.ClientPort, total), true);
            return ret;
        }

        /// <summary>
        /// 资源释放
        /// </summary>
        public void DisposeP2p() {
            Stopwatch watch = new Stopwatch();
            watch.Start();
            // Cleared first, so that the stops below start no queued task.
            P2PDownload._init = false;
            try {
                // Stopping a task reports e_stop, which marks it Paused. Queued tasks stay in the
                // list as NeedToPrepare, and the catch lets NdP2PEnd run even if a stop throws.
                foreach (KeyValuePair<int, P2pTaskInfo> item in this._p2pList) {
                    if (item.Value.State == DownloaderState.Downloading)
                        this.Stop(item.Key);
                }
            }
            catch { }
            try {
                P2PInvoker.NdP2PEnd();
            }
            catch {
            }
            // Closing and clearing the window makes the next InitP2p build a new one with a new
            // handle.
            if (this._msg != null) {
                this._msg.Close();
                this._msg = null;
            }
            double total = watch.ElapsedMilliseconds / 1000.0d;
            watch.Stop();
            Logger.Instance.Log(string.Format("释放p2p，耗时:{0}", total), true);
        }

        /// <summary>
        /// 停止下载任务
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <returns></returns>
        public bool Stop(int id) {
            // STOP_ALL is the default stop flag.
            return Stop(id, true);
        }
        /// <summary>
        /// 停止下载任务
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <param name="stopAll">
        /// 是否停止所有下载（p2p和http）
        /// 当是p2p下载时，如果为false则表示第一优先原始下载。否则表示同时、并行下载
        /// 当是Http下载则等同 
        /// </param>
        /// <returns></returns>
        public bool Stop(int id, bool stopAll) {
            // Maps the flag to the native constants STOP_ALL (1) or STOP_DOWN (0).
            int stopflag = stopAll ? P2PInvoker.STOP_ALL : P2PInvoker.STOP_DOWN;
            return Stop(id, stopflag);
        }

        /// <summary>
        /// 删除下载任务（包括已下载文件）
        /// </summary>
        /// <param name="id">任务ID</param>
        public bool Delete(int id) {
            // Returns false for an unknown ID or when any step throws. The task leaves the list
            // before its seeding is stopped and its file is removed in the background. Stopping it
            // may also start a queued task.
            P2pTaskInfo info = null;
            if (this._p2pList.ContainsKey(id))
                info = this._p2pList[id];
            if (info == null) return false;
            try {
                this.Stop(id);
                this._p2pList.Remove(id);

                this.StopSeed(info);
                this.DeleteFile(info);
            }
            catch {
                return false;
            }
            return true;
        }

        #endregion

        /// <summary>
        /// 进度响应函数
        /// </summary>
        /// <param name="downLoadInfo"></param>
        /// <param name="downFlag"></param>
        private void _msg_OnDownloadHandler(DownloadInfo downLoadInfo, int downFlag) {
            // Finds the task whose ID matches the native message, and ignores messages for unknown
            // IDs or with both sizes zero. Any other message marks the task Downloading, or
            // Finished when both sizes are equal and above zero; for example, 1048576 of 1048576
            // bytes gives Finished.
            P2pTaskInfo info = null;
            foreach (KeyValuePair<int, P2pTaskInfo> item in this._p2pList) {
                if (item.Value.ID.Equals(downLoadInfo.nID)) {
                    info = item.Value;
                    break;
                }
            }
            if (info != null) {
                if (downLoadInfo.llFileSize == 0 && downLoadInfo.llDownSize == 0) return;
                info.State = DownloaderState.Downloading; 
                if (downLoadInfo.llFileSize == downLoadInfo.llDownSize && downLoadInfo.llFileSize > 0) info.State = DownloaderState.Finished;
                DownloadProgressEventArgs e = new DownloadProgressEventArgs(info);
                e.ID = info.ID;
                e.Hour = downLoadInfo.nHour;
                e.Min = downLoadInfo.nMin;
                e.Sec = downLoadInfo.nSec;
                e.Per = downLoadInfo.nPer;
                e.Speed = downLoadInfo.dSpeed;
                e.FileSize = downLoadInfo.llFileSize;
                e.DownSize = downLoadInfo.llDownSize;

                if (Logger.IsLog) {
                    // Each task gets its own progress file under P2pDownProcess in the log folder.
                    // For example, task 2 started at 14:05:09 writes to
                    // P2pDownProcess\Process_2_14_05_09.log.
                    string logFilePath = string.Format(@"P2pDownProcess\Process_{0}_{1}.log", e.ID, info.StartTime.ToString("HH_mm_ss"));
                    logFilePath = Path.Combine(Logger.Instance.LogFolder, logFilePath);
                    TimeSpan tp = DateTime.Now - info.StartTime;
                    string logText = string.Format("-->下载进度事件.任务ID:{0},url:{1} \r\n-->文件大小:{2},已下载:{3},下载速度:{4},耗时:{5}.", info.ID, info.Url, downLoadInfo.llFileSize, downLoadInfo.llDownSize, downLoadInfo.dSpeed, tp.TotalSeconds);
                    Logger.Instance.Log(logText, logFilePath);
                }

                info.DoDownloadProgress(e);
            }
        }

        /// <summary>
        /// 停止下载任务
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <param name="stopflag"></param>
        /// <returns></returns>
        private bool Stop(int id, int stopflag) {
            // Returns false for an unknown ID. It returns true without calling the library when
            // the task is not downloading. A positive native result is reported as e_stop, which
            // marks the task Paused and may start a queued task.
            if (!this._p2pList.ContainsKey(id)) return false;
            P2pTaskInfo info = this._p2pList[id];
            if (info.State != DownloaderState.Downloading) return true;
            int ret = P2PInvoker.NdP2PStop(id, stopflag);
            if (ret > 0) {
                // -199 暂停
                this.DoDownloadComplete(info, (int)E_DOWN_RESULT.e_stop);
            }
            return ret > 0;
        }

        /// <summary>
        /// 停止做种事件任务
        /// </summary>
        /// <param name="info"></param>
        private void StopSeed(P2pTaskInfo info) {
            // The library may rename the saved file with the .tq.dat suffix, so both names are
            // tried. Nothing happens when neither file exists.
            string filepath = info.SavePath;
            if (!File.Exists(filepath) && File.Exists(filepath + P2pExt))
                filepath += P2pExt;
            if (!File.Exists(filepath)) return;
            try {
                P2PInvoker.NdP2PStopSeedPath(filepath);
            }
            catch { }
        }

        /// <summary>
        /// 删除已下载的文件
        /// </summary>
        /// <param name="info"></param>
        private void DeleteFile(P2pTaskInfo info) {
            // Deletion runs on a background worker and tries up to 20 times, 200 ms apart, for
            // about 4 seconds, while the file may still be held. When neither name exists, fileN
            // stays empty and the first existence check ends the loop.
            BackgroundWorker bwMain = new BackgroundWorker();
            bwMain.DoWork += new DoWorkEventHandler((sender, e) => {
                try {
                    int count = 20;
                    string filepath = info.SavePath;
                    string fileN = string.Empty;
                    if (File.Exists(filepath))
                        fileN = filepath;
                    else if (File.Exists(filepath + P2pExt))
                        fileN = filepath + P2pExt;

                    while (count-- > 0) {
                        try {
                            if (!File.Exists(fileN)) break;
                            File.Delete(fileN);
                        }
                        catch { }
                        Thread.Sleep(200);
                    }
                }
                catch { }
            });
            bwMain.RunWorkerCompleted += new RunWorkerCompletedEventHandler((sender, e) => { });
            bwMain.RunWorkerAsync();
        }

        /// <summary>
        /// 生成任务ID
        /// </summary>
        /// <returns></returns>
        private int GenerateId() {
            // Returns the smallest positive integer not yet used as a key. With keys 1, 2 and 4 it
            // returns 3, so IDs freed by Delete are reused.
            int index = 1;
            while (true) {
                if (this._p2pList.ContainsKey(index)) index++;
                else break;
            }
            return index;
        }

        /// <summary>
        /// 具体的下载流程（包括延迟下载、同时下载数控制）
        /// </summary>
        /// <param name="info"></param>
        private void DoDownload(P2pTaskInfo info) {
            // Counts running tasks. Below the limit, the task is registered before it starts, so
            // progress messages can find it by ID. Otherwise it is queued as NeedToPrepare and its
            // subscribers are told through a progress event.
            int count = 0;
            foreach (KeyValuePair<int, P2pTaskInfo> item in this._p2pList) {
                if (item.Value.State == DownloaderState.Downloading) count++;
            }

            //同时下载数验证
            if (count < this._maxListCount) {
                if (!this._p2pList.ContainsKey(info.ID))
                    this._p2pList.Add(info.ID, info);
                info.State = DownloaderState.Downloading;

                this.DownloadFile(info);

                return;
            }
            else {
                info.State = DownloaderState.NeedToPrepare;
                DownloadProgressEventArgs e = new DownloadProgressEventArgs(info);
                info.DoDownloadProgress(e);
                if (!this._p2pList.ContainsKey(info.ID))
                    this._p2pList.Add(info.ID, info);
            }
        }

        /// <summary>
        /// 下载完成进行结果判断
        /// </summary>
        /// <param name="info"></param>
        /// <param name="result"></param>
        private void DoDownloadComplete(P2pTaskInfo info, int result) {
            // Success logs the average speed in KB/s; for example, 10485760 bytes in 20 seconds
            // gives 512. A finishing event with Per 100 is raised only if progress messages had
            // not already set Finished. The task is then seeded with a count of 0, and the timer
            // is started.
            string errorMsg = string.Empty;
            bool ret = this.DoCheckResult(result, out errorMsg);
            if (ret) {
                if (Logger.IsLog) {
                    int speed = 0;
                    long totalByte = 0;
                    TimeSpan tp = DateTime.Now - info.StartTime;
                    if (File.Exists(info.SavePath)) {
                        FileInfo fileInfo = new FileInfo(info.SavePath);
                        totalByte = fileInfo.Length;//p2p下载与http下载方式file.length存在0.81的比率问题
                        if (tp.TotalSeconds > 0) speed = (int)(fileInfo.Length / 1024 / tp.TotalSeconds);
                    }
                    string logText =
                        string.Format("下载任务完成.任务ID:{0},耗时:{1},平均速度:{2}, url:{3} \r\n文件大小:{4},文件保存路径:{5}", info.ID, tp.TotalSeconds, speed, info.Url, totalByte, info.SavePath);
                    Logger.Instance.Log(logText, true);
                }

                if (info.State != DownloaderState.Finished) {
                    info.State = DownloaderState.Finished;
                    DownloadProgressEventArgs e = new DownloadProgressEventArgs(info);
                    e.Per = 100;
                    if (File.Exists(info.SavePath)) {
                        FileInfo fileInfo = new FileInfo(info.SavePath);
                        e.DownSize = fileInfo.Length;
                        e.FileSize = fileInfo.Length;
                    }
                    info.DoDownloadProgress(e);
                }

                if (!this._p2pSeeds.ContainsKey(info)) {
                    this._p2pSeeds.Add(info, 0);
                    if (!this._timer.Enabled) this._timer.Start();
                }
                this.DoAssignP2pList();
            }
            else {
                // A stop makes the task Paused without raising an event. Any other failure makes
                // it EndedWithError and raises an event carrying the message from DoCheckResult.
                if (result == (int)E_DOWN_RESULT.e_stop) {
                    if (Logger.IsLog) {
                        string logText =
                            string.Format("暂停任务任务ID:{0},url:{1} \r\n文件保存路径:{2}", info.ID, info.Url, info.SavePath);
                        Logger.Instance.Log(logText);
                    }

                    info.State = DownloaderState.Paused;
                } else {
                    if (Logger.IsLog) {
                        string logText =
                            string.Format("下载任务失败.任务ID:{0},错误信息:{1} \r\nurl:{2} \r\n文件保存路径:{3}", info.ID, errorMsg, info.Url, info.SavePath);
                        Logger.Instance.Log(logText);
                    }

                    info.State = DownloaderState.EndedWithError;

                    DownloadProgressEventArgs e = new DownloadProgressEventArgs(info);
                    e.ErrorMessage = errorMsg;
                    info.DoDownloadProgress(e);
                }
                // Success and failure both free a slot, so both try to start the next queued task.
                this.DoAssignP2pList();
            }
        }

        /// <summary>
        /// Picks the queued task with the lowest Priority value. On ties the first one enumerated
        /// wins. It starts that task only if a slot is free and P2P is initialised.
        /// </summary>
        private void DoAssignP2pList() {
            int count = 0;
            P2pTaskInfo nextInfo = null;
            foreach (KeyValuePair<int, P2pTaskInfo> item in this._p2pList) {
                if (item.Value.State == DownloaderState.Downloading) {
                    count++;
                }
                else if (item.Value.State == DownloaderState.NeedToPrepare) {
                    if (nextInfo == null || nextInfo.Priority > item.Value.Priority)
                        nextInfo = item.Value;
                }
            }
            // The _init check keeps queued tasks waiting after DisposeP2p. Only one task starts
            // per call, matching the one slot that a completion frees.
            if (count < this._maxListCount && nextInfo != null && P2PDownload._init)
                this.DoDownload(nextInfo);
        }

        /// <summary>
        /// 具体执行下载任务的方式。异步、同步
        /// </summary>
        /// <param name="info"></param>
        private void DownloadFile(P2pTaskInfo info) {
            // IsSync true returns at once and finishes on a background worker. False blocks the
            // calling thread until NdP2PDown returns. In both cases an exception is treated as
            // result 0, and completion handling always runs.
            if (info.IsSync) {
                this.DownloadFileInBackground(info);
            }
            else {
                int e_result = 0;
                info.StartTime = DateTime.Now;
                try {
                    e_result = DoP2pDown(info);
                }
                catch {
                    e_result = 0;
                }
                finally {
                    this.DoDownloadComplete(info, e_result);
                }
            }
        }

        /// <summary>
        /// The result is captured by both lambdas: DoWork sets it on a pool thread, and
        /// RunWorkerCompleted reads it. When the worker is started from the UI thread,
        /// RunWorkerCompleted runs there, so the task list and timer are touched on that thread.
        /// </summary>
        private void DownloadFileInBackground(P2pTaskInfo info) {
            int e_result = 0;
            info.StartTime = DateTime.Now;
            BackgroundWorker bwMain = new BackgroundWorker();
            bwMain.DoWork += new DoWorkEventHandler((sender, e) => {
                try {
                    e_result = DoP2pDown(info);
                }
                catch {
                    e_result = 0;
                }
            });
            bwMain.RunWorkerCompleted += new RunWorkerCompletedEventHandler((sender, e) => {
                this.DoDownloadComplete(info, e_result);
            });
            bwMain.RunWorkerAsync();
        }

        /// <summary>
        /// 校验是否下载成功
        /// </summary>
        /// <param name="e_result"></param>
        /// <param name="errorMsg"></param>
        /// <returns></returns>
        private bool DoCheckResult(int e_result, out string errorMsg) {
            // Only e_success returns true. Every other known code gets its own message, and
            // unknown codes get the same message as e_max.
            errorMsg = string.Empty;
            bool ret = false;
            switch (e_result) {
                case (int)E_DOWN_RESULT.e_success: errorMsg = "成功"; ret = true; break;
                case (int)E_DOWN_RESULT.e_fail: errorMsg = "下载失败"; break;
                case (int)E_DOWN_RESULT.e_max: errorMsg = "无效错误"; break;
                case (int)E_DOWN_RESULT.e_stop: errorMsg = "已暂停"; break;
                case (int)E_DOWN_RESULT.e_no_init: errorMsg = "未初始化"; break;
                case (int)E_DOWN_RESULT.e_id_equal: errorMsg = "id已存在"; break;
                case (int)E_DOWN_RESULT.e_split_block: errorMsg = "分割块失败"; break;
                case (int)E_DOWN_RESULT.e_url_size: errorMsg = "连接服务器失败"; break;
                case (int)E_DOWN_RESULT.e_url_fmt: errorMsg = "下载地址校验失败"; break;
                case (int)E_DOWN_RESULT.e_check_dir: errorMsg = "校验目录失败"; break;
                case (int)E_DOWN_RESULT.e_file_new_fail: errorMsg = "创建文件失败"; break;
                case (int)E_DOWN_RESULT.e_space_no_enough: errorMsg = "磁盘空间不够"; break;
                case (int)E_DOWN_RESULT.e_save_data: errorMsg = "保存断点失败"; break;
                case (int)E_DOWN_RESULT.e_modifi_data: errorMsg = "修改断点失败"; break;
                case (int)E_DOWN_RESULT.e_file_chk: errorMsg = "生成校验失败"; break;
                default: errorMsg = "无效错误"; break;
            }
            return ret;
        }

        /// <summary>
        /// Runs on the worker thread when IsSync is true. The return value is the native result
        /// code that DoCheckResult interprets.
        /// </summary>
        private int DoP2pDown(P2pTaskInfo info) {
            // An existing file at the save path has seeding stopped and is deleted before the new
            // download starts.
            if (File.Exists(info.SavePath)) {
                this.StopSeed(info);
                try { File.Delete(info.SavePath); } catch { }
            }

            if (Logger.IsLog) {
                string logText = string.Format("开始下载任务.任务ID:{0},url:{1} \r\n文件保存路径:{2}.", info.ID, info.Url, info.SavePath);
                Logger.Instance.Log(logText, true);
            }

            // The arguments are nForce FORCE_ALL, the message window handle for progress, and a
            // callback interval of 1000.
            return P2PInvoker.NdP2PDown(info.Url, info.SavePath, info.ID, P2PInvoker.FORCE_ALL, this._handleMsg, IntPtr.Zero, 1000);
        }
    }
}

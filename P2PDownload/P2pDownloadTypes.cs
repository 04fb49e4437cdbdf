namespace P2PDownload
{
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>
    /// 进度状态处理结构体
    /// </summary>
    public struct DownloadInfo
    {
        /// <summary>
        /// 进度状态编号
        /// </summary>
        public int nID;
        /// <summary>
        /// 进度状态百分比
        /// </summary>
        public int nPer;
        /// <summary>
        /// 下载时间小时
        /// </summary>
        public int nHour;
        /// <summary>
        /// 下载时间分钟
        /// </summary>
        public int nMin;
        /// <summary>
        /// 下载事件秒
        /// </summary>
        public int nSec;
        /// <summary>
        /// 下载速度,单位KB/S
        /// </summary>
        public double dSpeed;
        /// <summary>
        /// 文件已下载字节数
        /// </summary>
        public long llDownSize;
        /// <summary>
        /// 文件字节数
        /// </summary>
        public long llFileSize;
    }

    /// <summary>
    /// 下载状态
    /// </summary>
    public enum DownloaderState : byte
    {
        /// <summary>
        /// 需要开始下载
        /// </summary>
        NeedToPrepare,
        /// <summary>
        /// 下载准备中
        /// </summary>
        Preparing,
        /// <summary>
        /// 等待重新连接
        /// </summary>
        WaitingForReconnect,
        /// <summary>
        /// 下载准备完成
        /// </summary>
        Prepared,
        /// <summary>
        /// 下载中
        /// </summary>
        Downloading ,
        /// <summary>
        /// 下载暂停中
        /// </summary>
        Pausing,
        /// <summary>
        /// 下载已暂停
        /// </summary>
        Paused,
        /// <summary>
        /// 下载已结束
        /// </summary>
        Finished,
        /// <summary>
        /// 下载提前结束存在错误
        /// </summary>
        EndedWithError  
    }

    /// <summary>
    /// 下载任务优先级
    /// </summary>
    public enum Priority
    {
        /// <summary>
        /// Declared order gives Highest 0 through Lowest 4, so a smaller value means a higher
        /// priority. New tasks start at Normal (2).
        /// </summary>
        Highest, High, Normal, Low, Lowest
    }

    /// <summary>
    /// Dll下载函数返回结果处理
    /// </summary>
    public enum E_DOWN_RESULT
    {
        /// <summary>
        /// DownFile reports below 0 as failure and above 0 as success. 0 matches e_fail.
        /// </summary>
        e_success = 1,//成功
        e_fail = 0,//失败

        /// <summary>
        /// Error codes run without gaps from -200 up to -180, each one above the previous, and
        /// e_max holds the smallest value. Values are explicit, so a new code needs its own unused
        /// number.
        /// </summary>
        e_max = -200,//异常定义
        e_stop = -199,//停止
        e_no_init = -198,//初始化失败
        e_id_equal = -197,//任务已存在
        e_split_block = -196,//预分配空间块失败
        e_block_empty = -195,//没有空的下载块供配
        e_has_down = -194,//已经下载
        e_url_native = -193,//分析URL获取下载站点失败
        e_url_size = -192,//取得文件大小或查找URL或取得文件名失败
        e_url_fmt = -191,//URL非标准网址
        e_check_dir = -190,//保存文件的目录创建失败
        e_file_exist = -189,//目标文件已存在
        e_file_tmp_exist = -188,//相同任务正在进行
        e_file_new_fail = -187,//创建临时文件失败
        e_file_open_fail = -186,//调用内核函数打开文件失败
        e_file_path = -185,//临时文件路径编码转换失败,调用系统编码函数失败，不是utf-8格式
        e_file_chk = -184,//计算hash库失败
        e_file_rename = -183,//重命名失败
        e_space_no_enough = -182,//磁盘剩余空间不足
        e_save_data = -181,//保存数据操作失败
        e_modifi_data = -180,//修改数据失败
    }

    /// <summary>
    /// 种子信息
    /// </summary>
    public struct SeedInfo
    { 
      /// <summary>
      /// 当前正在共享的吸血人数
      /// </summary>
      public int num;
      
      /// <summary>
      /// 种子上传速度
      /// </summary>
      public double dSpeed;
      
      /// <summary>
      /// 种子上传总大小
      /// </summary>
      public long llUpSize;
      
      /// <summary>
      /// 原文件大小
      /// </summary>
      public long size;
      
      /// <summary>
      /// 种子文件路径
      /// </summary>
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
      public string file;
      
      /// <summary>
      /// 种子文件生成的dat数据文件
      /// </summary>
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
      public string dat;
      
      /// <summary>
      /// 原文件的哈希值
      /// </summary>
      [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
      public string chk;   
    }
    
    /// <summary>
    /// 下载回调函数定义
    /// </summary>
    /// <param name="downloadTask">下载状态信息</param>
    public delegate void DownloadingCallback(DownloadProgressEventArgs downloadTask);

    /// <summary>
    /// 下载状态触发事件参数，传递了下载信息包括错误信息
    /// </summary>
    public class DownloadProgressEventArgs : EventArgs
    {
        /// <summary>
        /// The numeric fields mirror DownloadInfo from nID to llFileSize in the same units:
        /// percent, elapsed hours, minutes and seconds, KB/s, and bytes.
        /// </summary>
        private int _id;
        private int _per;
        private int _hour;
        private int _min;
        private int _sec;
        private double _speed;
        private long _downSize;
        private long _fileSize;
        private P2pTaskInfo _info;
        private string _errorMsg;

        /// <summary>
        /// ID编号
        /// </summary>
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// 下载当前进度
        /// </summary>
        public int Per
        {
            get { return _per; }
            set { _per = value; }
        }

        /// <summary>
        /// 下载所用时间小时
        /// </summary>
        public int Hour
        {
            get { return _hour; }
            set { _hour = value; }
        }

        /// <summary>
        /// 下载所用时间分钟
        /// </summary>
        public int Min
        {
            get { return _min; }
            set { _min = value; }
        }

        /// <summary>
        /// 下载所用时间秒
        /// </summary>
        public int Sec
        {
            get { return _sec; }
            set { _sec = value; }
        }

        /// <summary>
        /// 下载速度KB/s
        /// </summary>
        public double Speed
        {
            get { return _speed; }
            set { _speed = value; }
        }

        /// <summary>
        /// 已下载大小
        /// </summary>
        public long DownSize
        {
            get { return _downSize; }
            set { _downSize = value; }
        }

        /// <summary>
        /// 文件大小
        /// </summary>
        public long FileSize
        {
            get { return _fileSize; }
            set { _fileSize = value; }
        }

        /// <summary>
        /// P2P任务信息
        /// </summary>
        public P2pTaskInfo Info
        {
            // Info has no setter. It is fixed by the constructor and is null if null was passed
            // in.
            get { return _info; }
        }

        /// <summary>
        /// P2P错误信息
        /// </summary>
        public string ErrorMessage
        {
            get { return _errorMsg; }
            set { _errorMsg = value; }
        }

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="info">P2p任务</param>
        public DownloadProgressEventArgs(P2pTaskInfo info)
        {
            this._info = info;
        }

        /// <summary>
        /// 带参数的构造函数
        /// </summary>
        /// <param name="info">P2p任务参数</param>
        /// <param name="errormsg">错误信息</param>
        public DownloadProgressEventArgs(P2pTaskInfo info, string errormsg)
            : this(info)
        {
            // Chaining to this(info) sets the task before the message. ErrorMessage stays null
            // when the one-argument constructor is used.
            this._errorMsg = errormsg;
        }
    }

    /// <summary>
    /// P2P任务信息实体类型
    /// </summary>
    public class P2pTaskInfo
    {
        /// <summary>
        /// Until assigned, the defaults are ID -1, IsSync false, Priority Normal, StartTime
        /// DateTime.MinValue, and State NeedToPrepare, which is the enum's zero value.
        /// </summary>
        private int _id;
        private string _url;
        private string _savePath;
        private bool _isSync = false;
        private EventHandler<DownloadProgressEventArgs> _onDownloadProgress;
        private Priority _priority = Priority.Normal;
        private DateTime _startTime;
        private DownloaderState _state;

        /// <summary>
        /// 构造函数
        /// </summary>
        /// <param name="url">需要下载的url</param>
        /// <param name="savePath">文件保存的本地路径</param>
        public P2pTaskInfo(string url, string savePath)
        {
            // -1 lies outside the positive range DownFile reports for success, so it marks a task
            // that has not been given an ID.
            this._id = -1;
            this._url = url;
            this._savePath = savePath;
        }

        /// <summary>
        /// 下载进度状态改变触发事件
        /// </summary>
        public event EventHandler<DownloadProgressEventArgs> OnDownloadProgress
        {
            // The delegate stays private, so only DoDownloadProgress can invoke it.
            add { _onDownloadProgress += value; }
            remove { _onDownloadProgress -= value; }
        }

        /// <summary>
        /// P2P任务ID
        /// </summary>
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// 是否同步
        /// </summary>
        public bool IsSync
        {
            get { return _isSync; }
            set { _isSync = value; }
        }

        /// <summary>
        /// 下载的url
        /// </summary>
        public string Url
        {
            // Url and SavePath have no setters and are fixed at construction, so a different
            // target needs a new P2pTaskInfo.
            get { return _url; }
        }

        /// <summary>
        /// 保存的路径地址
        /// </summary>
        public string SavePath
        {
            get { return _savePath; }
        }

        /// <summary>
        /// 任务开始的时间
        /// </summary>
        public DateTime StartTime
        {
            get { return _startTime; }
            set { _startTime = value; }
        }

        /// <summary>
        /// 下载状态
        /// </summary>
        public DownloaderState State
        {
            get { return _state; }
            set { _state = value; }
        }

        /// <summary>
        /// 下载任务优先级
        /// </summary>
        public Priority Priority
        {
            get { return _priority; }
            set { _priority = value; }
        }

        /// <summary>
        /// 触发下载进度状态变化时间，传递包含下载进度状态信息的DownloadProgressEventArgs参数
        /// </summary>
        /// <param name="e">进度状态参数</param>
        internal void DoDownloadProgress(DownloadProgressEventArgs e)
        {
            // With no subscribers this does nothing. Because the method is internal, only this
            // assembly can raise the event, and handlers receive this task as sender.
            if (_onDownloadProgress != null) _onDownloadProgress(this, e);
        }
    }

    /// <summary>
    /// 定义下载回调函数
    /// </summary>
    /// <param name="downLoadInfo">下载信息</param>
    /// <param name="downFlag">标志位</param>
    public delegate void DoDownloadHandler(DownloadInfo downLoadInfo,int downFlag);

    /// <summary>
    /// P2P下载Dll接口
    /// </summary>
    public interface IP2pDownload
    {
        /// <summary>
        /// 初始化下载库
        /// </summary>
        /// <returns>成功返回true,失败返回false</returns>
        bool InitP2p();
        
        /// <summary>
        /// 带种子数的初始化
        /// </summary>
        /// <param name="seedTimes">种子数</param>
        /// <returns>成功返回true,失败返回false</returns>
        bool InitP2p(int seedTimes);
        
        /// <summary>
        /// 带消息名称初始化
        /// </summary>
        /// <param name="msgName">消息名称</param>
        /// <returns>成功返回true,失败返回false</returns>
        bool InitP2p(string msgName);
        
        /// <summary>
        /// 带端口号初始化
        /// </summary>
        /// <param name="msgName">消息名称</param>
        /// <param name="p2pPort">端口号</param>
        /// <returns>成功返回true,失败返回false</returns>
        bool InitP2p(string msgName, int p2pPort);
        
        /// <summary>
        /// 带消息名称，端口号和种子数的初始化函数
        /// </summary>
        /// <param name="msgName">消息名称</param>
        /// <param name="p2pPort">端口号</param>
        /// <param name="seedTimes">种子数</param>
        /// <returns>成功返回true,失败返回false</returns>
        bool InitP2p(string msgName, int p2pPort, int seedTimes);

        /// <summary>
        /// 下载文件，使用任务条目ID
        /// </summary>
        /// <param name="id">任务条目ID</param>
        /// <returns>小于0失败，大于0成功</returns>
        int DownFile(int id);

        /// <summary>
        /// 下载文件，使用任务条目实体类
        /// </summary>
        /// <param name="info">P2P任务条目</param>
        /// <returns>小于0失败，大于0成功</returns>
        int DownFile(P2pTaskInfo info);

        /// <summary>
        /// 下载文件，使用任务条目实体类和是否同步参数
        /// </summary>
        /// <param name="info">P2p任务条目</param>
        /// <param name="isSync">是否同步</param>
        /// <returns>小于0失败，大于0成功</returns>
        int DownFile(P2pTaskInfo info, bool isSync);

        /// <summary>
        /// 终止下载任务
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <returns>成功返回1，失败返回0</returns>
        bool Stop(int id);

        /// <summary>
        /// 停止任务
        /// </summary>
        /// <param name="id">任务ID</param>
        /// <param name="stopAll">是否全部停止</param>
        /// <returns>成功返回1，失败返回0</returns>
        bool Stop(int id, bool stopAll);

        /// <summary>
        /// 终止下载
        /// </summary>
        /// <param name="id">下载ID</param>
        /// <returns>false终止下载失败 true终止下载成功</returns>
        bool Delete(int id);

        /// <summary>
        /// 资源释放
        /// </summary>
        void DisposeP2p();
    }
}

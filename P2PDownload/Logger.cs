/*
 * Writes timestamped diagnostic text and exception reports to log files through one shared
 * instance, and echoes some of them to the console. Logging is on only if a P2pLogs folder exists
 * beside the application when the instance is built. Every write checks the static IsLog flag
 * first and then the per-instance Enable flag. Writes to the default folder go to one file per
 * day, from CreateLog(); Log(text, logFile) writes to any path and creates its folder first. Each
 * write opens the file for append, writes, flushes and closes it, and exceptions inside the write
 * blocks are swallowed.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Diagnostics;

namespace P2PDownload {
    /// <summary>
    /// P2P日志类
    /// </summary>
    public class Logger {
        #region singleton
        /// <summary>
        /// Created when the type is first used, so the folder check in the constructor runs once
        /// per application domain.
        /// </summary>
        private static readonly Logger instance = new Logger();

        private Logger() {
            this.logfolder = Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "P2pLogs");
            // IsLog is decided only here. Creating the folder later, or pointing LogFolder
            // somewhere else, does not turn logging on.
            Logger.IsLog = Directory.Exists(this.logfolder);
        }

        /// <summary>
        /// 获取日志类单例
        /// </summary>
        public static Logger Instance {
            get {
                return instance;
            }
        }

        #endregion

        /// <summary>
        /// 是否可用日志
        /// </summary>
        public static bool IsLog;

        /// <summary>
        /// 是否可用日志
        /// </summary>
        private bool enable = true;

        /// <summary>
        /// 日志目录地址
        /// </summary>
        private string logfolder = string.Empty;

        /// <summary>
        /// 是否可用日志
        /// </summary>
        public bool Enable {
            get {
                return this.enable;
            }
            set {
                this.enable = value;
            }
        }

        /// <summary>
        /// 日志目录地址。此属性如果不修改，则保持与可执行文件在同一目录
        /// </summary>
        public string LogFolder {
            get {
                return this.logfolder;
            }
            set {
                this.logfolder = value;
            }
        }

        #region log method
        /// <summary>
        /// 日志记录异常信息
        /// </summary>
        /// <param name="ex"></param>
        public void Log(Exception ex) {
            // The current call stack is captured here, not the exception's stack, so the report
            // shows both where the exception came from and which callers asked to log it. A
            // failure while walking frames only leaves that list short.
            if (!Logger.IsLog) return;
            try {
                if (this.enable && !string.IsNullOrEmpty(this.logfolder)) {
                    List<string> logStacks = new List<string>();
                    try {
                        StackTrace stack = new StackTrace();
                        foreach (StackFrame item in stack.GetFrames()) {
                            logStacks.Add(item.GetMethod().Name);
                        }
                    }
                    catch {
                    }
                    string logFile = CreateLog();
                    using (StreamWriter sw = new StreamWriter(logFile, true)) {
                        StringBuilder log = new StringBuilder();
                        // The report is framed by separator lines and contains the time, message,
                        // source, exception stack and caller names. It is printed to the console
                        // and appended to today's file.
                        log.AppendLine("########## ########## ########## ########## ##########");
                        log.AppendLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
                        log.AppendLine(ex.Message);
                        log.AppendLine("---------- ---------- Source---- ---------- ----------");
                        log.AppendLine(ex.Source);
                        log.AppendLine("---------- ---------- StackTrace ---------- ----------");
                        log.AppendLine(ex.StackTrace);
                        log.AppendLine("---------- ---------- InvokeStack --------- ----------");
                        foreach (string item in logStacks) log.AppendLine(item);
                        log.AppendLine("---------- ---------- ---------- ---------- ----------");
                        Console.WriteLine(log.ToString());
                        sw.Write(log.ToString());
                        sw.Flush();
                    }
                }
            }
            catch {

            }
        }

        /// <summary>
        /// 日志记录
        /// </summary>
        /// <param name="text"></param>
        public void Log(string text) {
            // When IsLog is false, CreateLog returns an empty path and the overload below stops at
            // its own IsLog check.
            string logFile = CreateLog();
            this.Log(text, logFile);
        }

        /// <summary>
        /// 日志记录
        /// </summary>
        /// <param name="text"></param>
        /// <param name="logFile"></param>
        public void Log(string text, string logFile) {
            // Used for per-task progress files in subfolders. Unlike the other overloads, it
            // ignores LogFolder and creates the target folder itself. Each entry is an HH:mm:ss
            // time, a colon, the text, and then a blank line.
            if (!Logger.IsLog) return;
            try {
                if (this.enable && !string.IsNullOrEmpty(logFile)) {
                    CreateLog(logFile);
                    using (StreamWriter sw = new StreamWriter(logFile, true)) {
                        string log = string.Format("{0}:{1}", DateTime.Now.ToString("HH:mm:ss"), text);
                        sw.WriteLine(log);
                        sw.WriteLine();
                        sw.Flush();
                    }
                }
            }
            catch {

            }
        }

        /// <summary>
        /// 日志记录
        /// </summary>
        /// <param name="text"></param>
        /// <param name="isSp">是否额外输出分隔标题行</param>
        public void Log(string text, bool isSp) {
            if (!Logger.IsLog) return;
            try {
                if (this.enable && !string.IsNullOrEmpty(this.logfolder)) {
                    string logFile = CreateLog();
                    using (StreamWriter sw = new StreamWriter(logFile, true)) {
                        string lt = string.Format("---------- Log Text -> {0} ----------", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
                        // With isSp true, a header line carrying the full date and time comes
                        // before the entry, both on the console and in the file.
                        if (isSp)
                            Console.WriteLine(lt);
                        string log = string.Format("{0}:{1}", DateTime.Now.ToString("HH:mm:ss"), text);
                        Console.WriteLine(log);
                        Console.WriteLine();
                        if (isSp) {
                            sw.WriteLine(lt);
                        }
                        sw.WriteLine(log);
                        sw.WriteLine();
                        sw.Flush();
                    }
                }
            }
            catch {
            }
        }
        #endregion

        /// <summary>
        /// 生成日志文件
        /// </summary>
        /// <returns></returns>
        private string CreateLog() {
            // Returns the path of today's file in LogFolder, creating the file empty if it is
            // absent. The folder is not created here, so it must already exist. In the custom date
            // format, the p2p_ prefix and the underscores are copied as literal text, which gives
            // one file per calendar day.
            if (!Logger.IsLog) return string.Empty;
            string logFile = Path.Combine(logfolder, DateTime.Now.ToString("p2p_yyyy_MM_dd")) + ".log";
            if (!File.Exists(logFile)) File.Create(logFile).Close();
            return logFile;
        }

        /// <summary>
        /// 生成日志文件
        /// </summary>
        /// <param name="logFile"></param>
        private void CreateLog(string logFile) {
            // Directory.CreateDirectory does nothing when the folder already exists, so calling
            // this before every write costs only the checks.
            string folder = Path.GetDirectoryName(logFile);
            Directory.CreateDirectory(folder);
            if (!File.Exists(logFile)) File.Create(logFile).Close();
        }
    }
}

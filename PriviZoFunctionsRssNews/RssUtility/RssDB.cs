/*
 * Keeps a local working copy of the phone's RSS news database in a temp folder and runs all record
 * changes against it through one shared SQLite connection. Reload either downloads the phone's
 * rss.db or builds an empty schema with CreateRssDB, then creates that connection. The insert and
 * delete methods open the connection, run one statement or a select-then-delete pass, and close it
 * again in finally. UploadDb closes the connection and copies the local file back to the phone.
 * Reload must run before any data method, because until then the connection is null and
 * OpenConnect fails.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Data;
using System.Data.SQLite;
using PriviZo.SDK.Utility;
using PriviZo.Mobile.iPhone;

namespace PriviZo.Functions.RssNews.RssUtility
{
    /// <summary>
    /// Holds the local database copy and its connection. GetInstance hands out one process-wide
    /// instance, though the constructor is also public.
    /// </summary>
    public sealed class RssDB : IDisposable
    {
        /// <summary>
        /// Device used by Reload and UploadDb to test, download, copy and delete files. If it is
        /// null, both methods report failure.
        /// </summary>
        private readonly iPhoneInterface iphone;
        /// <summary>
        /// Connection to the local copy, created by Reload and replaced on each reload. The data
        /// methods open and close it on every call rather than keeping it open.
        /// </summary>
        private SQLiteConnection rssConn;
        /// <summary>
        /// Local copy of the database. Reload deletes it first so a stale copy is not reused.
        /// </summary>
        private string mstrRssTempDB = Folder.TempFolder + "rss.db";
        public readonly string rssDBOnPhone = StaticCheckClass.iPhoneNewsPath + "rss.db";
        /// <summary>
        /// Settings file on the phone. Reload deletes it when it creates a new database, and
        /// UploadDb deletes it after uploading.
        /// </summary>
        private readonly string iniFileOnPhone = StaticCheckClass.iPhoneNewsPath + "db.ini";

        #region "self-defined data"
        /// <summary>
        /// Built lazily by GetInstance. Once it is set, later calls return it whatever device they
        /// pass.
        /// </summary>
        private static RssDB instance = null;
        private static readonly object locker = new object();
        #endregion

        #region "constructor and destructor"
        public RssDB(iPhoneInterface iphone)
        {
            Folder.CheckFolder();
            this.iphone = iphone;
        }

        /// <summary>
        /// Only closes an open connection and swallows any error. The connection object stays
        /// assigned, so a later OpenConnect can reopen it.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (rssConn != null && rssConn.State == ConnectionState.Open)
                {
                    rssConn.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Double-checked locking: the outer test skips the lock once the instance exists. The
        /// inner test stops two threads that both saw null from each building an instance.
        /// </summary>
        public static RssDB GetInstance(iPhoneInterface iphone)
        {
            if (instance == null)
            {
                lock (locker)
                {
                    if (instance == null)
                    {
                        instance = new RssDB(iphone);
                    }
                }
            }
            return instance;
        }
        #endregion

        #region "public methods"
        public bool Reload()
        {
            return Reload(false);
        }

        /// <summary>
        /// 刷新数据库（实质是删除当前电脑上的RSS数据库，再从手机上把RSS数据库拉回来）
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool Reload(bool isCreateDB)
        {
            bool result = false;
            try
            {
                // Closing and deleting the old copy is best effort; a failure here is ignored and
                // the method goes on.
                try
                {
                    CloseConnect();
                    if (File.Exists(mstrRssTempDB))
                    {
                        File.Delete(mstrRssTempDB);
                    }
                }
                catch
                {
                }
                // When no device is connected, nothing is downloaded or created. The result stays
                // false and the existing connection object is left as it was.
                if (iphone != null && iphone.IsConnected)
                {
                    // Example: Reload() passes false, so if the phone already has rss.db it is
                    // downloaded. Reload(true), or a phone without the file, deletes db.ini on the
                    // phone and builds an empty schema locally instead.
                    if (!isCreateDB && iphone.Exists(rssDBOnPhone))
                    {
                        result = iphone.DownFromPhone(rssDBOnPhone, mstrRssTempDB);
                    }
                    else
                    {
                        iphone.DeleteFile(iniFileOnPhone);
                        result = CreateRssDB(mstrRssTempDB);
                    }
                    // The connection is rebuilt even when the download or creation failed, so it
                    // always points at the temp path. The returned flag, not the connection, tells
                    // whether the file was produced.
                    if (rssConn != null)
                    {
                        rssConn.Close();
                        rssConn.Dispose();
                        rssConn = null;
                    }
                    string sqlCon = "Data Source=" + mstrRssTempDB + ";Version=3";
                    rssConn = PriviZo.SDK.Utility.SQLiteClass.GetSQLiteConnection(sqlCon);
                }
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// 打开数据库连接
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool OpenConnect()
        {
            // Returns false only when Reload has not yet created the connection or when opening
            // throws. An already open connection counts as success.
            if (rssConn != null)
            {
                if (rssConn.State != ConnectionState.Open)
                {
                    try
                    {
                        rssConn.Open();
                    }
                    catch
                    {
                        return false;
                    }
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// 关闭数据库连接
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool CloseConnect()
        {
            // A null connection counts as success, so Reload and UploadDb can call this before any
            // connection exists.
            if (rssConn != null)
            {
                if (rssConn.State == ConnectionState.Open)
                {
                    try
                    {
                        rssConn.Close();
                    }
                    catch
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// 上传数据库，即把电脑上的RSS数据库上传到手机上
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool UploadDb()
        {
            bool result;
            try
            {
                // Closing first means nothing is left open on the local file while it is copied to
                // the phone.
                CloseConnect();
                // 检查数据文件路径
                if (iphone != null && iphone.IsConnected && File.Exists(mstrRssTempDB))
                {
                    // 创建专用文件夹
                    if (!iphone.Exists(StaticCheckClass.iPhoneNewsPath))
                    {
                        iphone.CreateDirectory(StaticCheckClass.iPhoneNewsPath);
                    }
                    // 传送数据文件到手机
                    bool copyResult = iphone.CopyToPhone(mstrRssTempDB, rssDBOnPhone);

                    // 修改数据文件的用户和组
                    // 用chown -RH 501 *;
                    string chownParam = rssDBOnPhone + '\t' + "501" + "\r\n";
                    //chown中有chgrp功能，故只修改一次即可。
                    if (StaticCheckClass.ndMobile.VersionNumber >= 113)
                    {
                        // Ownership is changed only when the device reports a version number of at
                        // least 113. The parameter string is the phone path, a tab, the owner
                        // value and a CRLF.
                        StaticCheckClass.ndMobile.Chown(chownParam);
                    }
                    // 删除配置文件
                    if (StaticCheckClass.ndMobile.Exists(iniFileOnPhone))
                    {
                        StaticCheckClass.ndMobile.DeleteFile(iniFileOnPhone);
                    }
                    // Only the copy result decides the return value. The ownership change and the
                    // db.ini deletion go through StaticCheckClass.ndMobile rather than the iphone
                    // field.
                    result = copyResult;
                }
                else
                {
                    result = false;
                }
            }
            catch
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// 创建RSS数据库
        /// </summary>
        /// <param name="path">RSS数据库保存的路径</param>
        /// <returns>成功返回true，失败返回false</returns>
        public bool CreateRssDB(string path)
        {
            // The script drops group_member if present and creates rssinfo with an autoincrement
            // Id; the integer columns date, collection, readed, size and star default to 0. It
            // does not drop rssinfo, and Reload only runs it after deleting the temp copy.
            string cmdSQL = @"DROP TABLE IF EXISTS [group_member];CREATE TABLE 'rssinfo'([Id] integer PRIMARY KEY ASC AUTOINCREMENT UNIQUE NOT NULL,[name] varchar(256),[summary] varchar(1024),
                              [filename] varchar(256),[date] integer DEFAULT 0,[type] varchar(50),[collection] integer DEFAULT 0,[source] varchar(50),[readed] integer DEFAULT 0,
                              [size] integer DEFAULT 0,[star] integer DEFAULT 0,[keyword] varchar(50))";
            string error = string.Empty;

            //创建新的数据库
            string sqlCon = "Data Source=" + path + ";Version=3";
            SQLiteConnection cnn = PriviZo.SDK.Utility.SQLiteClass.GetSQLiteConnection(sqlCon);
            // The transaction is begun before the try, so a failure to connect or begin propagates
            // to the caller instead of returning false. Reload catches it and reports false.
            SQLiteTransaction tran = cnn.BeginTransaction();
            try
            {
                //创建RSS信息表
                PriviZo.SDK.Utility.SQLiteClass.ExecuteNoneQuery(cmdSQL, cnn, null, tran, ref error);
                tran.Commit();
                return true;
            }
            catch
            {
                tran.Rollback();
                return false;
            }
            finally
            {
                // This connection is separate from rssConn and is closed whether or not the script
                // succeeded.
                cnn.Close();
            }
        }

        /// <summary>
        /// 插入新的RSS记录
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool InsertRss(string name, string summary, string filename, DateTime date, string type, string source, int size, string keyword)
        {
            //存储错误信息
            bool result = false;

            // Dates are stored as the integer from Common.GetPhoneTime, so DeleteOverTimeRss
            // converts its cutoff the same way for the comparison to line up. Text values go
            // through ReplaceSQL before being formatted into the statement; size and date are
            // written as plain numbers.
            try
            {
                //日期
                int datei = (int)PriviZo.SDK.Utility.Common.GetPhoneTime(date);
                // 用来接收错误信息
                string error = string.Empty;
                string cmdsql = string.Empty;

                //插入语句
                cmdsql = "Insert into [rssinfo](name,summary,filename,date,type,source,size,keyword) values('{0}','{1}','{2}',{3},'{4}','{5}',{6},'{7}')";
                cmdsql = string.Format(cmdsql, SQLiteClass.ReplaceSQL(name), SQLiteClass.ReplaceSQL(summary), SQLiteClass.ReplaceSQL(filename), datei, SQLiteClass.ReplaceSQL(type), SQLiteClass.ReplaceSQL(source), size, SQLiteClass.ReplaceSQL(keyword));
                //打开连接
                if (!OpenConnect()) return false;
                //执行语句
                PriviZo.SDK.Utility.SQLiteClass.ExecuteNoneQuery(cmdsql, this.rssConn, null, null, ref error);
                // Success means ExecuteNoneQuery left the error string empty. A thrown exception
                // also yields false.
                result = string.IsNullOrEmpty(error);
            }
            catch
            {
                result = false;
            }
            finally
            {
                // Runs even on the early return when OpenConnect fails, so every call ends with
                // the connection closed.
                CloseConnect();
            }
            //返回结果
            return result;
        }

        /// <summary>
        /// 删除指定日期之前的历史记录
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool DeleteOverTimeRss(DateTime date)
        {
            //存储错误信息
            bool result = false;

            try
            {
                //日期
                int datei = (int)PriviZo.SDK.Utility.Common.GetPhoneTime(date);
                // 用来接收错误信息
                string error = string.Empty;
                string cmdsql = string.Empty;
                //删除语句
                cmdsql = "delete from [rssinfo] where date<{0}";
                // Example: if the cutoff converts to 1000, a row with date 999 is deleted and a
                // row with date 1000 is kept, because the comparison is strict.
                cmdsql = string.Format(cmdsql, datei);
                //打开连接
                if (!OpenConnect()) return false;
                //执行语句
                PriviZo.SDK.Utility.SQLiteClass.ExecuteNoneQuery(cmdsql, this.rssConn, null, null, ref error);
                result = string.IsNullOrEmpty(error);
            }
            catch
            {
                result = false;
            }
            finally
            {
                CloseConnect();
            }
            //返回结果
            return result;
        }

        /// <summary>
        /// 删除手机上已不存在对应文件的历史记录
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool DeleteEmptyLink()
        {
            //存储错误信息
            bool result = false;

            try
            {
                // 用来接收错误信息
                string error = string.Empty;
                string cmdsql = string.Empty;
                //查询语句
                cmdsql = "select [Id],[filename] from [rssinfo]";
                //打开连接
                if (!OpenConnect()) return false;
                //执行语句
                DataTable tb = SQLiteClass.ExecuteSQL(cmdsql, this.rssConn, ref error);
                // If the select reports an error or returns no table, result stays false and
                // nothing is deleted.
                if (tb != null && string.IsNullOrEmpty(error))
                {
                    for (int index = 0; index < tb.Rows.Count; index++)
                    {
                        DataRow dr = tb.Rows[index];
                        // Each filename is checked as a path under the phone news folder. If the
                        // device is disconnected, no row is deleted, and the method can still
                        // return true without removing anything.
                        if (StaticCheckClass.ndMobile.IsConnected && !StaticCheckClass.ndMobile.Exists(StaticCheckClass.iPhoneNewsPath + dr[1].ToString()))
                        {
                            cmdsql = "delete from [rssinfo] where Id={0}";
                            cmdsql = String.Format(cmdsql, dr[0].ToString());
                            // The same error variable is reused for every row's delete, so a failed
                            // delete stays in it for the result.
                            SQLiteClass.ExecuteNoneQuery(cmdsql, this.rssConn, null, null, ref error);
                        }
                    }
                    result = string.IsNullOrEmpty(error);
                }
            }
            catch
            {
                result = false;
            }
            finally
            {
                CloseConnect();
            }
            //返回结果
            return result;
        }

        /// <summary>
        /// 删除指定channel title的历史记录
        /// </summary>
        /// <returns>成功返回true，否则返回false</returns>
        public bool DeleteByChannelTitle(string channelTitle)
        {
            //存储错误信息
            bool result = false;

            try
            {
                // 用来接收错误信息
                string error = string.Empty;
                string cmdsql = string.Empty;
                //删除语句
                cmdsql = "delete from [rssinfo] where type=@type";
                // Rows are matched on the type column. A null title becomes an empty string, which
                // matches rows whose type is the empty string but not rows where it is NULL,
                // because = never matches NULL in SQL.
                SQLiteParameter[] parameters = { new SQLiteParameter("@type", channelTitle ?? string.Empty) };
                //打开连接
                if (!OpenConnect()) return false;
                //执行语句
                PriviZo.SDK.Utility.SQLiteClass.ExecuteNoneQuery(cmdsql, this.rssConn, parameters, null, ref error);
                result = string.IsNullOrEmpty(error);
            }
            catch
            {
                result = false;
            }
            finally
            {
                CloseConnect();
            }
            //返回结果
            return result;
        }
        #endregion
    }
}

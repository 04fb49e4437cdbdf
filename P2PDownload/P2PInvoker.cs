/*
 * Declares the entry points of the native p2pdll.dll library and the constants passed to them.
 * P2PDownload uses NdP2PInit, NdP2PDown, NdP2PStop, NdP2PStopSeedPath and NdP2PEnd through this
 * class. Every import uses the cdecl calling convention. No CharSet is given, so string arguments
 * are marshalled as ANSI strings.
 */
using System;

using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace P2PDownload
{
    public class P2PInvoker
    {
        /// <summary>
        /// 消息名
        /// </summary>
        public const int WM_DOWNMESSAGE = 1324;

        public const int DOWN_FLAG = 999;



        //--Need Force--//
        public const int FORCE_NULL = 0;
        /// <summary>
        /// The positive flags are separate bits and can be combined with bitwise OR. In two's
        /// complement, -1 has every bit set, which covers all of them; DoP2pDown passes this value.
        /// </summary>
        public const int FORCE_ALL = -1;
        public const int FORCE_EXT_URL = 1;
        public const int FORCE_HAS_DOWN = 2;
        public const int FORCE_COVER = 4;
        public const int FORCE_COVER_TMP = 8;

        /// <summary>
        /// Stop flags for NdP2PStop. P2PDownload passes STOP_ALL when stopAll is true and STOP_DOWN
        /// otherwise.
        /// </summary>
        public const int STOP_DOWN = 0;
        public const int STOP_ALL = 1;

        /// <summary>
        /// 消息码
        /// </summary>
        public const int WM_USER = 1024;

        //--Export DLL Function--//
        /// <summary>
        /// 初始化
        /// </summary>
        /// <param name="sServerUrl">服务器地址</param>
        /// <param name="port">p2p端口</param>
        /// <param name="szCfgPath">种子文件路径</param>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PInit(string sServerUrl, int port, string szCfgPath);

        /// <summary>
        /// 释放
        /// </summary>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PEnd();

        /// <summary>
        /// 下载
        /// </summary>
        /// <param name="szUrl">下载地址</param>
        /// <param name="szPath">本地保存地址</param>
        /// <param name="nID">每个下载唯一ID，不可重复</param>
        /// <param name="nForce">强制下载非SP飞检文件这个可以从数据库里拿</param>
        /// <param name="hwnd">消息句柄</param>
        /// <param name="pMem">保留暂时无用</param>
        /// <param name="nFreq">消息回调频率</param>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PDown(string szUrl, string szPath, int nID, int nForce, IntPtr hwnd, IntPtr pMem, int nFreq);

        /// <summary>
        /// 下载停止
        /// </summary>
        /// <param name="nID"></param>
        /// <param name="lStop"></param>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PStop(int nID, int lStop);

        /// <summary>
        /// 获取文件大小
        /// </summary>
        /// <param name="szUrl"></param>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern long NdP2PGetSize(string szUrl);

        /// <summary>
        /// 扫描所有种子
        /// </summary>
        /// <param name="ppSeedList"></param>
        /// <returns></returns>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PGetSeedList(ref IntPtr ppSeedList);

        /// <summary>
        /// Stops seeding selected by the string argument rather than by file path.
        /// </summary>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PStopSeedChk(string szChk);

        /// <summary>
        /// Called by StopSeed with a path that exists, which is either the save path or the save
        /// path with the .tq.dat suffix.
        /// </summary>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdP2PStopSeedPath(string szPath);

        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void NdSetLimitSpeed(int lLimit);

        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdGetLimitSpeed();

        /// <summary>
        /// The int parameter is passed where a flag is expected, with zero and non-zero as the two
        /// choices.
        /// </summary>
        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdMapUpnpPort(int bWait);

        [DllImport("p2pdll.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int NdUnMapUpnpPort(int bWait);
    }
}

/*
 * Reads the IPv4 TCP connection table from the Windows IP Helper API to find which local ports are
 * in which state. InitP2p uses CheckTcpInfo to skip ports that already have a listening socket.
 * Both readers use the same two calls: the first, with a null buffer, only reports the size
 * needed, and the second fills unmanaged memory. The rows are then copied out one at a time, with
 * ports converted from network to host byte order, and the buffer is freed afterwards.
 */
namespace P2PDownload {
    using System;
    using System.Net;
    using System.Runtime.InteropServices;

    public static class TcpHelper {
        /// <summary>
        /// These values follow the Windows MIB_TCP_STATE numbering that GetTcpTable writes into
        /// each row's dwState. They are static fields, not constants, so they can be reassigned.
        /// </summary>
        public static int MIB_TCP_STATE_CLOSED = 1;

        public static int MIB_TCP_STATE_LISTEN = 2;

        public static int MIB_TCP_STATE_SYN_SENT = 3;

        public static int MIB_TCP_STATE_SYN_RCVD = 4;

        public static int MIB_TCP_STATE_ESTAB = 5;

        public static int MIB_TCP_STATE_FIN_WAIT1 = 6;

        public static int MIB_TCP_STATE_FIN_WAIT2 = 7;

        public static int MIB_TCP_STATE_CLOSE_WAIT = 8;

        public static int MIB_TCP_STATE_CLOSING = 9;

        public static int MIB_TCP_STATE_LAST_ACK = 10;

        public static int MIB_TCP_STATE_TIME_WAIT = 11;

        public static int MIB_TCP_STATE_DELETE_TCB = 12;

        /// <summary>
        /// 获取TCP连接表
        /// </summary>
        [DllImport("iphlpapi.dll")]
        private static extern int GetTcpTable(IntPtr pTcpTable, ref Int32 pdwSize, bool bOrder);

        /// <summary>
        /// 转换网络字节顺序为本地字节顺序。
        /// </summary>
        [DllImport("Ws2_32.dll")]
        private static extern ushort ntohs(ushort netshort);

        /// <summary>
        /// 获取IP地址
        /// </summary>
        /// <param name="ipAddrs"></param>
        /// <returns></returns>
        public static string GetIpAddress(long ipAddrs) {
            // IPAddress(long) reads the address as stored in the row. A value outside the 32-bit
            // unsigned range throws, and then the decimal number is returned instead.
            try {
                IPAddress ipAdr = new IPAddress(ipAddrs);
                return ipAdr.ToString();
            }
            catch {
                return ipAddrs.ToString();
            }
        }

        /// <summary>
        /// 对MIB_TCPROW进行封装
        /// </summary>
        public struct MIB_TCPROW {
            /// <summary>
            /// 连接状态（1,2,3,4,........,12）
            /// </summary>
            public int dwState;   /* 连接状态（1,2,3,4,........,12） */
            /// <summary>
            /// 本地地址
            /// </summary>
            public int dwLocalAddr; /* 本地IP */
            /// <summary>
            /// 本地端口
            /// </summary>
            public int dwLocalPort; /* 本地端口 */
            /// <summary>
            /// 远端地址
            /// </summary>
            public int dwRemoteAddr; /* 远端IP */
            /// <summary>
            /// 远端端口
            /// </summary>
            public int dwRemotePort;/* 远端端口 */
        }

        /// <summary>
        /// 对MIB_TCPTABLE进行封装
        /// </summary>
        public struct MIB_TCPTABLE {
            /// <summary>
            /// TCP连接数
            /// </summary>
            public Int32 dwNumEntries;/* TCP连接数 */
            /// <summary>
            /// TCP连接表
            /// </summary>
            public MIB_TCPROW[] TcpTables; /* TCP连接表 */
        }

        /// <summary>
        /// 获取tcp表
        /// </summary>
        /// <returns></returns>
        public static MIB_TCPTABLE GetTcpTableInfo() {
            // The table starts with a 4-byte row count, followed by 20-byte rows of five ints
            // each.
            IntPtr bufferPtr = IntPtr.Zero;

            Int32 bufferSize = 0;
            MIB_TCPTABLE tcpTab;
            tcpTab.dwNumEntries = 0;
            tcpTab.TcpTables = null;

            //获取bufferSize
            //只有第二个或第三个参数为0的情况下才会成功。结果通过bufferSize获得。
            GetTcpTable(bufferPtr, ref bufferSize, false);
            //没有TCP连接
            if (bufferSize == 0) {
                // A size of zero after the first call is treated as an empty table.
                return tcpTab;
            }

            //获取实际的数据
            bufferPtr = Marshal.AllocHGlobal(bufferSize);
            // Rows are read at offset 4 + i × structSize; with 20-byte rows, row 2 starts at byte
            // 44.
            int structSize = Marshal.SizeOf(typeof(MIB_TCPROW));

            if (GetTcpTable(bufferPtr, ref bufferSize, false) != 0) {
                Marshal.FreeHGlobal(bufferPtr);
                return tcpTab;
            }

            // The row count is the table's leading dwNumEntries: the buffer may hold more room.
            int tcpCount = Marshal.ReadInt32(bufferPtr);
            tcpTab.TcpTables = new MIB_TCPROW[tcpCount];

            for (int i = 0; i < tcpCount; i++) {
                IntPtr p = new IntPtr(bufferPtr.ToInt64() + 4 + i * structSize);

                //类型转换，序列化
                MIB_TCPROW row = (MIB_TCPROW)Marshal.PtrToStructure(p, typeof(MIB_TCPROW));
                // The port is kept in the low 16 bits in network byte order. Port 8910 (0x22CE) is
                // read as 0xCE22, and ntohs swaps it back to 8910.
                row.dwLocalPort = ntohs((ushort)row.dwLocalPort);
                row.dwRemotePort = ntohs((ushort)row.dwRemotePort);
                tcpTab.TcpTables[i] = row;
            }

            Marshal.FreeHGlobal(bufferPtr);

            tcpTab.dwNumEntries = tcpCount;

            return tcpTab;
        }

        /// <summary>
        /// 获取端口是否处于指定状态
        /// </summary>
        /// <returns></returns>
        public static bool CheckTcpInfo(int port, int state) {
            // Returns true at the first row whose local port and state both match, on any local
            // address. The finally block frees the buffer on every exit. There is no catch, so
            // exceptions reach the caller, where InitP2p catches them.
            IntPtr bufferPtr = IntPtr.Zero;
            int bufferSize = 0;
            try {
                GetTcpTable(bufferPtr, ref bufferSize, false);
                if (bufferSize == 0) return false;
                bufferPtr = Marshal.AllocHGlobal(bufferSize);
                int structSize = Marshal.SizeOf(typeof(MIB_TCPROW));
                if (GetTcpTable(bufferPtr, ref bufferSize, false) != 0) return false;
                int tcpCount = Marshal.ReadInt32(bufferPtr);
                for (int i = 0; i < tcpCount; i++) {
                    // The cast to long keeps the pointer arithmetic correct in 64-bit processes.
                    IntPtr p = new IntPtr((long)bufferPtr + 4 + i * structSize);
                    MIB_TCPROW row = (MIB_TCPROW)Marshal.PtrToStructure(p, typeof(MIB_TCPROW));
                    row.dwLocalPort = ntohs((ushort)row.dwLocalPort);
                    row.dwRemotePort = ntohs((ushort)row.dwRemotePort);
                    if (row.dwLocalPort == port && row.dwState == state) {
                        return true;
                    }
                }
            }
            finally {
                if (bufferPtr != IntPtr.Zero) Marshal.FreeHGlobal(bufferPtr);
            }
            return false;
        }
    }
}

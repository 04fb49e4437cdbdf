/*
 * Wraps the ANSI Win32 private-profile calls in kernel32 so INI files can be read and written as
 * plain strings. Each reader allocates an unmanaged buffer of fixed size and lets the API fill it.
 * It then copies out exactly as many characters as the API reports and frees the buffer, so
 * anything longer than the buffer comes back cut off. When the key or section is passed as null,
 * the API returns a list of names instead of a value: one string with a null character after each
 * name, which the counting methods walk. Writes and deletions go straight to the file through the
 * same API.
 */
using System;
using System.Runtime.InteropServices;

namespace AutoUpdater2
{
    class IniClass
    {
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileStringA(string lpApplicationName, string lpKeyName, string lpDefault, IntPtr lpReturnedString, int nSize, string lpFileName);
        [DllImport("kernel32")]
        private static extern int WritePrivateProfileStringA(string lpApplicationName, string lpKeyName, string lpString, string lpFileName);
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileSectionA(string lpAppName, string lpReturnedString, int nSize, string lpFileName);
        [DllImport("kernel32")]
        private static extern int WritePrivateProfileSectionA(string lpApplicationName, byte[] lpAllKeyName, string lpFileName);

        #region static Function

        /// <summary>
        /// Reads one value into a 255-byte buffer, so at most 254 characters come back. A missing
        /// key or file gives an empty string, because the default passed is empty and the length
        /// returned is then zero.
        /// </summary>
        public static string GetIniSectionKey(string sSection, string sKey, string sIniFileName)
        {
            int i = 0;
            string ss = "";

            IntPtr ptr = Marshal.AllocHGlobal(255);
            i = GetPrivateProfileStringA(sSection, sKey, "", ptr, 255, sIniFileName);
            ss = Marshal.PtrToStringAnsi(ptr, i);
            Marshal.FreeHGlobal(ptr);
            return ss;
        }

        /// <summary>
        /// Returns true only when the API reports success with a non-zero result.
        /// </summary>
        public static bool SetIniSectionKey(string sSection, string sKey, string sValue, string sIniFileName)
        {
            int i = 0;

            i = WritePrivateProfileStringA(sSection, sKey, sValue, sIniFileName);
            if (i != 0)
            {
                return true;
            }
            return false;
        }

        public static int GetIniSectionKeyCount(string sSection, string sIniFileName)
        {
            int i = 0;
            IntPtr ptr = Marshal.AllocHGlobal(1024);
            string strTemp = "";
            int iPos = 0;
            int iCount = 0;
            i = GetPrivateProfileStringA(sSection, null, "", ptr, 1024, sIniFileName);
            strTemp = Marshal.PtrToStringAnsi(ptr, i);
            Marshal.FreeHGlobal(ptr);
            // Counts names by cutting the list at each null: for "a\0b\0" the first null is at 1
            // (count 1, rest "b\0"), then at 1 again (count 2, rest ""), then none is found,
            // giving 2. A null at position 0, meaning an empty name, also ends the loop.
            iPos = strTemp.IndexOf('\0');
            while (iPos > 0)
            {
                iCount++;
                strTemp = strTemp.Substring(iPos + 1);
                iPos = strTemp.IndexOf('\0');
            }
            return iCount;
        }

        /// <summary>
        /// Returns the section's key list raw, with a null after each name, limited to what fits in
        /// 1024 bytes.
        /// </summary>
        public static string GetIniSectionAllKey(string sSection, string sIniFileName)
        {
            int i = 0;
            IntPtr ptr = Marshal.AllocHGlobal(1024);
            string strTemp = "";
            i = GetPrivateProfileStringA(sSection, null, "", ptr, 1024, sIniFileName);
            strTemp = Marshal.PtrToStringAnsi(ptr, i);
            Marshal.FreeHGlobal(ptr);
            return strTemp;
        }

        public static void SetIniSectionAllKey(string sSection, string sAllKey, string sIniFileName)
        {
            // Each entry of sAllKey is a key=value pair ended by a null, and this adds the last
            // entry's null when it is missing.
            sAllKey += sAllKey.EndsWith("\0") ? "" : "\0";
            // Mono's string marshalling stops at the first null, so the list is passed as bytes,
            // ended by a second null where a string's terminator would stand.
            WritePrivateProfileSectionA(sSection, System.Text.Encoding.Default.GetBytes(sAllKey + "\0"), sIniFileName);
        }

        /// <summary>
        /// Uses the same walk as GetIniSectionKeyCount, but with both section and key null the API
        /// lists section names instead.
        /// </summary>
        public static int GetIniSectionCount(string sIniFileName)
        {
            int i = 0;
            IntPtr ptr = Marshal.AllocHGlobal(1024);
            string strTemp;
            int iPos = 0;
            int iCount = 0;
            i = GetPrivateProfileStringA(null, null, "", ptr, 1024, sIniFileName);
            strTemp = Marshal.PtrToStringAnsi(ptr, i);
            Marshal.FreeHGlobal(ptr);
            iPos = strTemp.IndexOf('\0');
            while (iPos > 0)
            {
                iCount++;
                strTemp = strTemp.Substring(iPos + 1);
                iPos = strTemp.IndexOf('\0');
            }
            return iCount;
        }

        public static string GetIniAllSection(string sIniFileName)
        {
            int i = 0;
            // The buffer is ten times the one GetIniSectionCount uses, so the two can disagree on
            // a file whose section list exceeds 1024 bytes.
            IntPtr ptr = Marshal.AllocHGlobal(10240);
            i = GetPrivateProfileStringA(null, null, "", ptr, 10240, sIniFileName);
            string strTemp = Marshal.PtrToStringAnsi(ptr, i);
            Marshal.FreeHGlobal(ptr);
            return strTemp;
        }

        public static void DeleteSection(string sSection, string sIniFileName)
        {
            // A null key removes the whole section together with all of its keys.
            WritePrivateProfileStringA(sSection, null, null, sIniFileName);
        }

        public static void DeleteSectionKey(string sSection, string sKey, string sIniFileName)
        {
            // A null value removes just this key and leaves the rest of the section in place.
            WritePrivateProfileStringA(sSection, sKey, null, sIniFileName);
        }
        #endregion
    }
}

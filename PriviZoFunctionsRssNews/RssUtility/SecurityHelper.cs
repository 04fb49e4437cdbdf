/*
 * Scrambles and unscrambles URL parameter text. UrlIncrypt Base64-encodes the UTF-16 bytes and
 * swaps the two halves of the result, and UrlDecrypt swaps the halves back and decodes. Either
 * method returns "error" on any exception.
 */
using System;
using System.Text;
using System.Security.Cryptography;

namespace PriviZo.Functions.RssNews.RssUtility
{
    public class SecurityHelper
    {
        public SecurityHelper()
        {
        }

        public string UrlDecrypt(string strUrl)
        {
            try
            {
                // Base64 output length is a multiple of four, so both halves are equal and the
                // swap undoes itself: "ABCDEFGH" becomes "EFGHABCD" and then "ABCDEFGH" again.
                if (strUrl.Length > 2)
                {
                    strUrl = strUrl.Substring(strUrl.Length / 2) + strUrl.Substring(0, strUrl.Length / 2);
                }
                byte[] p = Convert.FromBase64String(strUrl);

                string str = Encoding.Unicode.GetString(p);

                return str;
            }
            catch
            {
                return "error";
            }
        }

        public string UrlIncrypt(string strUrl)
        {
            try
            {
                byte[] p;

                p = Encoding.Unicode.GetBytes(strUrl);
                string str = Convert.ToBase64String(p, Base64FormattingOptions.None);

                if (str.Length > 2)
                {
                    str = str.Substring(str.Length / 2) + str.Substring(0, str.Length / 2);
                }
                return str;
            }
            catch
            {
                return "error";
            }
        }
    }
}

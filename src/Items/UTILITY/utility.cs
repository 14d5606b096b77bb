/*
 * Small formatting helpers: a timestamp prefix for log lines and the host part of a URL.
 */
using System;

namespace Pinger.Items.UTILITY
{
    public class utility
    {
        /// <summary>
        ///  現在時刻取得(yy/M/d HH:mm:ss)
        /// </summary>
        public string now_date
        {
            get
            {
                // Two-digit year, unpadded month and day, and 24-hour time, followed by a trailing
                // space so the text can be placed directly before a message.
                return DateTime.Now.ToString("yy/M/d HH:mm:ss") + " ";
            }
        }

        public string CheckUri(string url)
        {
            // URLからドメイン部だけ返す
            System.Uri u = new System.Uri(url);
            return u.Authority;
        }
    }
}

/*
 * A ping target that is saved in the settings. Send takes the four blog values, and Post builds an
 * XML-RPC methodCall from the ones chosen by UseParams. Post then sends it by HTTP POST to
 * PingTarget on a thread-pool thread. The reply goes through Utility's xmlparser, and results or
 * errors are reported to the two log callbacks. The callbacks are not protobuf members, so a
 * deserialized target has them unset until they are assigned.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using ProtoBuf;

namespace Pinger.Net
{
    /// <summary>
    /// ping送信先。ProtoMember の番号は保存形式なので変えないこと。
    /// logcb と pinglogcb は保存されないので、読み込み後に PingCtrl が設定する。
    /// </summary>
    [ProtoContract]
    public class SendPing
    {
        /// <summary>
        /// メインのログ
        /// </summary>
        public MainWindow.LogWriterFunc logcb;
        /// <summary>
        /// この送信先のログ
        /// </summary>
        public MainWindow.LogWriterFunc pinglogcb;

        [ProtoMember(1)]
        public string Name { get; set; }
        /// <summary>
        /// XML-RPC のメソッド名
        /// </summary>
        [ProtoMember(2)]
        public string Method { get; set; }
        /// <summary>
        /// 送信先URL
        /// </summary>
        [ProtoMember(3)]
        public string PingTarget { get; set; }
        /// <summary>
        /// [ブログ名、ブログアドレス、記事アドレス、RSSアドレス]送るかどうか
        /// </summary>
        [ProtoMember(4)]
        public bool[] UseParams { get; set; }
        [ProtoMember(5)]
        public bool Able { get; set; }

        /// <summary>
        /// protobuf-net 用
        /// </summary>
        public SendPing()
        {
        }
        /// <summary>
        /// Only the main log is set here; pinglogcb must still be assigned before a send.
        /// </summary>
        public SendPing(MainWindow.LogWriterFunc _logcb)
        {
            this.logcb = _logcb;
        }

        /// <summary>
        /// 新しい送信先の初期値
        /// </summary>
        public void Initalize()
        {
            this.Name = "";
            this.Method = "";
            this.PingTarget = "";
            // All four are off, so a new target posts only methodName with an empty params element
            // until the user chooses values.
            this.UseParams = new bool[] { false, false, false, false };
            this.Able = true;
        }

        /// <summary>
        /// ping送信。UrlThread の作業スレッドからも呼ばれるので、送信はスレッドプールで行い、
        /// 結果はログのコールバックへ渡す。
        /// </summary>
        public void Send(string title, string home, string page, string rss)
        {
            string[] values = new string[] { title, home, page, rss };
            // Send returns before the request is made, so sends for several sites or targets can
            // overlap. Results come back only through the callbacks.
            ThreadPool.QueueUserWorkItem(o => Post(values));
        }

        private void Post(string[] values)
        {
            try
            {
                // POSTするXMLデータの作成、UseParams で選ばれた値だけを送る
                MemoryStream ms = new MemoryStream();
                // UTF8Encoding(false) writes no byte-order mark, so the body starts with the XML
                // declaration, which matches the charset in ContentType.
                using (XmlWriter w = XmlWriter.Create(ms, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
                {
                    w.WriteStartElement("methodCall");
                    w.WriteElementString("methodName", this.Method);
                    w.WriteStartElement("params");
                    // Unused values are left out, not sent empty: with UseParams {true, true,
                    // false, false}, only the name and home address become params.
                    for (int i = 0; i < values.Length; i++)
                    {
                        if (this.UseParams[i])
                        {
                            w.WriteStartElement("param");
                            // Each value is written as plain text inside <value>, which XML-RPC
                            // reads as a string.
                            w.WriteElementString("value", values[i]);
                            w.WriteEndElement();
                        }
                    }
                    w.WriteEndElement();
                    w.WriteEndElement();
                }
                // ToArray comes after the writer's using block, because disposing the writer
                // flushes the last bytes into ms.
                byte[] postData = ms.ToArray();

                WebRequest request = WebRequest.Create(this.PingTarget);
                request.Method = "POST";
                request.ContentType = "text/xml; charset=UTF-8";
                // ContentLength has to be set before GetRequestStream opens the body.
                request.ContentLength = postData.Length;
                using (Stream reqStream = request.GetRequestStream())
                {
                    reqStream.Write(postData, 0, postData.Length);
                }

                string reply;
                using (WebResponse result = request.GetResponse())
                using (StreamReader reader = new StreamReader(result.GetResponseStream(), Encoding.UTF8))
                {
                    reply = reader.ReadToEnd();
                }

                // The target's own log gets a time line and then the parsed reply lines, and the
                // main log gets one summary line.
                this.pinglogcb(APP.Utility.obj.util.now_date + "\r\n" + APP.Utility.obj.xmlparser.ReadResult(reply));
                this.logcb("PING [" + this.Name + "] pingを送信しました。");
            }
            catch (Exception ex)
            {
                // Any failure in building, sending, reading or parsing lands here, so a fault
                // reply that parses well still counts as sent.
                this.pinglogcb(APP.Utility.obj.util.now_date + ex.Message);
                this.logcb("ERROR [" + this.Name + "] ping送信に失敗しました。");
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }
    }
}

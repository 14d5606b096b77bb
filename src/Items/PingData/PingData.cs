/*
 * Stores ping destinations for protobuf serialization, keyed by the authority part of each URL.
 * add2 picks the XML-RPC method name and which of the four fields to send. add builds the pingitem
 * and refuses a second entry for the same authority, and Init seeds the default list through add2.
 * checkUrl applies the same duplicate test without adding anything, so a caller can check a URL
 * first; Remove deletes by that same key.
 */
using System;
using System.Collections.Generic;
using ProtoBuf;

using Pinger.APP;
namespace Pinger.Items.PingData
{
    /// <summary>
    /// Only the ProtoMember-tagged dictionary is serialized; the hash set and methods are not. The
    /// tag numbers identify fields in stored data, so changing them means earlier saves no longer
    /// map onto the fields.
    /// </summary>
    [ProtoContract]
    public class pingdata : StrageModel
    {
        /// <summary>
        /// ping送信データ一覧
        /// ドメインをkeyとする
        /// </summary>
        [ProtoMember(1)]
        public Dictionary<string,pingitem> pingdatalist = new Dictionary<string,pingitem>();


        /// <summary>
        /// ドメインの重複チェック
        /// </summary>
        private HashSet<string> urlhash = new HashSet<string>();
        public pingdata()
        {
            
        }

        /// <summary>
        /// 送信先 追加 その２
        /// 引数は　送信先url と　拡張で送る　true or false
        /// </summary>
        public void add2(string url, bool extend)
        {
            // Extended pings send all four fields; plain pings send only the blog name and blog
            // address, following the flag order in pingitem.parms.
            if (extend)
            {
                add(url,
                @"weblogUpdates.extendedPing",
                new bool[] { true, true, true, true });
            }
            else
            {
                add(url,
                @"weblogUpdates.ping",
                new bool[] { true, true, false, false });
            }

        }

        /// <summary>
        /// 送信先　削除
        /// </summary>
        public void Remove(string name )
        {
            // The key is the domain that add stored as Name; Dictionary.Remove ignores an unknown
            // key.
            this.pingdatalist.Remove(name);
        }

        /// <summary>
        /// 送信先　追加
        /// </summary>
        private void add(string url,
            string method,
            bool[] p
            )
        {
            string domain = GetDomain(url);
            pingitem n = new pingitem();
            // Name and the dictionary key are the same string, which lets Remove and the combo box
            // display work from the domain.
            n.Name = domain;
            n.URL = url;
            n.Method = method;
            n.parms = p;
            if (!this.pingdatalist.ContainsKey(domain))
            {
                this.pingdatalist.Add(n.Name, n);
            }
            else
            {
                // Nothing is added on a clash; the exception goes to the caller.
                throw new Exception("同じドメインが存在しています");
            }
               
        }
        /// <summary>
        /// ドメイン切り抜き
        /// </summary>
        public string GetDomain(string url)
        {
            Uri u = new Uri(url);
            return u.Authority;
        }

        /// <summary>
        /// urlからドメイン抜き出し重複チェック
        /// </summary>
        public void checkUrl(string url)
        {
            Uri u = new Uri(url);
            // Uses the same authority key as add, so a URL that passes here is accepted by add2 as
            // long as the list does not change in between; nothing is stored here.
            if (this.pingdatalist.ContainsKey(u.Authority))
            {
                throw new Exception("同じドメインが存在しています");
            }
        }
        public void AfterLoad()
        {
        }
        public void BeforeLoad()
        {
        }
        public void AfterSave()
        {
        }
        public void BeforeSave()
        {
        }

        public void Init()
        {
            // All adds share one try, so the first failure, such as a duplicate when the list is
            // already filled, is logged and the remaining defaults are skipped.
            try
            {
                //リスト初期化
                add2("http://api.my.yahoo.co.jp/RPC2", true);
                add2("http://ping.fc2.com/", false);
                add2("http://blogsearch.google.co.jp/ping/RPC2", true);
                add2("http://rpc.reader.livedoor.com/ping", true);
                add2("http://blog.goo.ne.jp/XMLRPC", false);
                add2("http://rpc.weblogs.com/RPC2", true);
                add2("http://blogsearch.google.com/ping/RPC2", true);
                add2("http://ping.freeblogranking.com/xmlrpc/", false);
                add2("http://blogsearch.google.us/ping/RPC2", true);
                add2("http://blogsearch.google.com.sg/ping/RPC2", true);
                add2("http://blogsearch.google.com.au/ping/RPC2", true);
                add2("http://blogsearch.google.co.za/ping/RPC2", true);
                add2("http://blogsearch.google.com.mx/ping/RPC2", true);
                add2("http://ping.dendou.jp/", false);
                add2("http://blogsearch.google.com.ua/ping/RPC2", true);
                add2("http://blogsearch.google.com.co/ping/RPC2", true);
                add2("http://blogsearch.google.com.sa/ping/RPC2", true);
                add2("http://blogsearch.google.com.tw/ping/RPC2", true);
                add2("http://blogsearch.google.com.pe/ping/RPC2", true);
                add2("http://blogsearch.google.com.uy/ping/RPC2", true);
                add2("http://blogsearch.google.com.tr/ping/RPC2", true);
                add2("http://blogsearch.google.com.br/ping/RPC2", true);
                add2("http://blogsearch.google.com.vn/ping/RPC2", true);
                add2("http://blogsearch.google.co.ma/ping/RPC2", true);
                add2("http://blogsearch.google.com.do/ping/RPC2", true);
                add2("http://blogsearch.google.be/ping/RPC2", true);
                add2("http://blogsearch.google.com.my/ping/RPC2", true);
                add2("http://blogsearch.google.at/ping/RPC2", true);
                add2("http://blogsearch.google.com.ar/ping/RPC2", true);
                add2("http://blogsearch.google.de/ping/RPC2", true);
                add2("http://rpc.twingly.com/", false);
                add2("http://blogsearch.google.jp/ping/RPC2", true);
                add2("http://blogsearch.google.co.uk/ping/RPC2", true);
                add2("http://blogsearch.google.co.il/ping/RPC2", true);
                add2("http://blogsearch.google.ca/ping/RPC2", true);
                add2("http://blogsearch.google.ro/ping/RPC2", true);
                add2("http://blogsearch.google.nl/ping/RPC2", true);
                add2("http://blogsearch.google.sk/ping/RPC2", true);
                add2("http://blogsearch.google.ae/ping/RPC2", true);
                add2("http://blogsearch.google.bg/ping/RPC2", true);
                add2("http://blogsearch.google.hr/ping/RPC2", true);
                add2("http://blogsearch.google.co.in/ping/RPC2", true);
                add2("http://blogsearch.google.ie/ping/RPC2", true);
                add2("http://blogsearch.google.co.ve/ping/RPC2", true);
                add2("http://blogsearch.google.co.id/ping/RPC2", true);
                add2("http://blogsearch.google.es/ping/RPC2", true);
                add2("http://blogsearch.google.se/ping/RPC2", true);
                add2("http://blogsearch.google.lt/ping/RPC2", true);
                add2("http://blogsearch.google.ru/ping/RPC2", true);
                add2("http://blogsearch.google.gr/ping/RPC2", true);
                add2("http://blogsearch.google.co.nz/ping/RPC2", true);
                add2("http://blogsearch.google.co.hu/ping/RPC2", true);
                add2("http://blogsearch.google.fr/ping/RPC2", true);
                add2("http://blogsearch.google.fi/ping/RPC2", true);
                add2("http://blogsearch.google.co.cr/ping/RPC2", true);
                add2("http://blogsearch.google.it/ping/RPC2", true);
                add2("http://blogsearch.google.co.th/ping/RPC2", true);
                add2("http://blogsearch.google.pt/ping/RPC2", true);
                add2("http://blogsearch.google.pl/ping/RPC2", true);
                add2("http://blogsearch.google.cl/ping/RPC2", true);
                add2("http://blogsearch.google.ch/ping/RPC2", true);
                add2("http://www.ping-next.net/ping/", false);
                add2("http://services.newsgator.com/ngws/xmlrpcping.aspx", true);
                add2("http://rpc.aitellu.com/", true);
                add2("http://slave-lady.com/link/ping/index.php", false);
                add2("http://rpc.bloggerei.de/ping/", true);
                add2("http://audiorpc.weblogs.com/RPC2", true);
                add2("http://www.blogpeople.net/servlet/weblogUpdates", true);
                add2("http://www.adultblogranking.com/ping.php/USER_ID/SITE_ID", true);
                add2("http://pingoo.jp/ping/", false);
                add2("http://blogpeople.net/servlet/weblogUpdates", true);
                add2("http://xping.pubsub.com/ping/", true);
                add2("http://ping.blogmura.com/xmlrpc/YOUR_PING_KEY", false);

            }catch(Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

        }
    }
    /// <summary>
    /// ping送信データ単位
    /// </summary>
    [ProtoContract]
    public class pingitem
    {
        /// <summary>
        /// ドメイン名
        /// </summary>
        [ProtoMember(1)]
        public string Name { get; set; }
        /// <summary>
        /// ping送信に使う、メソッド名
        /// </summary>
        [ProtoMember(2)]
        public string Method { get; set; }
        /// <summary>
        /// ping送信先のURL
        /// </summary>
        [ProtoMember(3)]
        public string URL { get; set; }
        /// <summary>
        /// [ブログ名、ブログアドレス、記事アドレス、RSSアドレス]送るかどうか
        /// </summary>
        [ProtoMember(4)]
        public bool[] parms { get; set; }

        /// <summary>
        /// The combo box in PingInitializeWindow shows items through ToString, so each entry
        /// appears by its domain name.
        /// </summary>
        public override string ToString()
        {
            return this.Name;
        }

    }
}

/*
 * Keeps one watched feed: its name, address, ping parameters and the items seen at the last fetch.
 * These fields are serialized with protobuf-net by their ProtoMember numbers. CheckRss and
 * ForcePing each download the feed, trying SyndicationFeed first and then an RSS 1.0 formatter,
 * and turn it into a four-string parameter set plus per-item records through ParseData. CheckRss
 * pings only when the item list changed, while ForcePing always pings. Both report through pingcb,
 * ctrllogcb and logcb, which they invoke without null checks, so all three callbacks must be set
 * before either method runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Xml.Serialization;
using ProtoBuf;
using System.Xml;
using System.ServiceModel.Syndication;
using skmFeedFormatters;

namespace Pinger.Items.URL
{
    /// <summary>
    /// protobuf-net writes only members marked with ProtoMember, keyed by their numbers, so
    /// renumbering a member stops previously saved data from mapping back onto it.
    /// </summary>
    [ProtoContract]
    public class UrlItem
    {
        /// <summary>
        /// Receives the multi-line text block that the check methods build for each ping, and
        /// failure messages prefixed with the current date.
        /// </summary>
        public delegate void UrlCtrlLogFunction(String log);

        public MainWindow.LogWriterFunc logcb;
        /// <summary>
        /// Called with four strings in the order title, home url, page url and feed url, matching
        /// the labels in the log text written right after each call.
        /// </summary>
        public MainWindow.CallPingerFunction pingcb;
        public UrlCtrlLogFunction ctrllogcb;

        [ProtoMember(1)]
        public  string Name
        {
            get;
            set;
        }

        [ProtoMember(2)]
        public string Url
        {
            get;
            set;
        }

        [ProtoMember(3)]
        public Int32 Timespan
        {
            get;
            set;
        }

        [ProtoMember(4)]
        public DateTime Beforetime
        {
            get;
            set;
        }

        /// <summary>
        /// Manually held ping values, used instead of the parsed feed values when Auto is false;
        /// the index order matches pingcb, and at least four entries are needed.
        /// </summary>
        [ProtoMember(5)]
        public string[] Params
        {
            get;
            set;
        }

        [ProtoMember(6)]
        public bool Able
        {
            get;
            set;
        }

        /// <summary>
        /// True sends the values parsed from the feed to pingcb; false sends Params.
        /// </summary>
        [ProtoMember(7)]
        public bool Auto
        {
            get;
            set;
        }

        /// <summary>
        /// Items from the last fetch, replaced by every successful download and used by CheckRss as
        /// the baseline for spotting new entries.
        /// </summary>
        [ProtoMember(8)]
        public List<Items.URL.Sub.RssData> rssdatalist = new List<Sub.RssData>();

        /// <summary>
        /// Shared body of == and !=: change=false returns true when equal, change=true returns true
        /// when different. rssdatalist is compared by count only, not by content, and Params must
        /// be non-null on both sides.
        /// </summary>
        public static bool equal(UrlItem a, UrlItem b, bool change)
        {
            // For ==, change is false, so ret is true and isnot is false, and the first mismatch
            // returns false; for != the two values swap.
            bool ret = !change;
            bool isnot = change;

            if (a.Name != b.Name)
            {
                return isnot;
            }
            if (a.Url != b.Url)
            {
                return isnot;
            }

            if (a.Timespan != b.Timespan)
            {
                return isnot;
            }

            if (a.Beforetime != b.Beforetime)
            {
                return isnot;
            }

            // Lengths are compared before the element loop so that b.Params[i] stays in range for
            // every index of a.Params.
            if (a.Params.Length != b.Params.Length)
            {
                return isnot;
            }
            if (a.Able != b.Able)
            {
                return isnot;
            }
            if (a.Auto != b.Auto)
            {
                return isnot;
            }
            if(a.rssdatalist.Count!=b.rssdatalist.Count)
            {
                return isnot;
            }

            for (int i = 0; i < a.Params.Length; i++)
            {
                if (a.Params[i] != b.Params[i])
                {
                    return isnot;
                }
            }

            return ret;
        }

        /// <summary>
        /// Dereferences both operands, so comparing against null with these operators reaches
        /// a.Name or b.Name.
        /// </summary>
        public static bool operator ==(UrlItem a, UrlItem b)
        {
            return equal(a, b, false);
        }

        public static bool operator !=(UrlItem a, UrlItem b)
        {
            return equal(a, b, true);
        }

        /// <summary>
        /// Nothing shown calls this from a constructor, so a new item has null Params until
        /// Initialized runs or deserialization fills it.
        /// </summary>
        public void Initialized()
        {
            try
            {
                Name = "";
                Url = "";
                Timespan = 6;
                Beforetime = DateTime.Now;
                Params = new string[] { "", "", "", "" };
                Able = true;
                Auto = true;
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        public void ForcePing()
        {
            try
            {
                // If the RSS 2.0 read fails, the RSS 1.0 read is tried; if that also fails, its
                // exception reaches the outer catch, which logs the failure and skips the ping.
                RssData output = new RssData();
                try
                {
                    output = rss2read(Url);
                }
                catch (Exception ex2)
                {
                    try
                    {
                        output = rss1read(Url);
                    }catch (Exception ex3)
                    { throw ex3; }
                }

                // When the shared stop flag is set after the download, the method returns without
                // storing the list or pinging.
                if (APP.Utility.obj.urlthd.ThdStop)
                    return;

                // The stored list is replaced whether or not its content changed.
                rssdatalist = output.List;

                if (Auto)
                {
                    pingcb(output.Params[0], output.Params[1], output.Params[2], output.Params[3]);
                    string log = "";
                    string date = APP.Utility.obj.util.now_date;
                    log += date + " Rss更新取得" + "\r\n";
                    log += "title: " + output.Params[0] + "\r\n";
                    log += "home url: " + output.Params[1] + "\r\n";
                    log += "page url: " + output.Params[2] + "\r\n";
                    log += "rss url: " + output.Params[3] + "\r\n";
                    ctrllogcb(log);
                }
                else
                {
                    pingcb(Params[0], Params[1], Params[2], Params[3]);
                    string log = "";
                    string date = APP.Utility.obj.util.now_date;
                    log += date + " Rss更新取得" + "\r\n";
                    log += "title: " + Params[0] + "\r\n";
                    log += "home url: " + Params[1] + "\r\n";
                    log += "page url: " + Params[2] + "\r\n";
                    log += "rss url: " + Params[3] + "\r\n";
                    ctrllogcb(log);
                }
                // Written after the ping and the control log, so it appears only when both
                // succeeded.
                logcb(Name + " 強制的にPingを発射しました。");
            }
            catch (Exception ex)
            {
                logcb(Name + " RSS取得に失敗しました。");
                ctrllogcb(APP.Utility.obj.util.now_date+ex.Message);
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        //RSSチェック
        public int CheckRss()
        {
            // Returns 1 when a change was detected and pinged, 0 when disabled or unchanged, and
            // -1 when any step, including the ping callback, throws.
            if (!Able)
            {
                return 0;
            }

            string date = "";
            RssData data = new RssData();

            try
            {

                // Runs before any download, so an address rejected here ends in the -1 path
                // without a fetch.
                APP.Utility.obj.util.CheckUri(Url);

                try
                {
                    data = rss2read(Url);
                }
                catch (Exception ex2)
                {
                    try
                    {
                        data = rss1read(Url);

                    }
                    catch (Exception ex3)
                    { throw ex3; }
                }

                bool diff = false;

                // Items count as changed when the counts differ or any publish date at the same
                // index differs. For example, 10 stored and 11 fetched is a change without looking
                // at dates; with 10 and 10, a newer date at index 0 stops the loop at once. Edited
                // titles with unchanged dates are not detected.
                if (data.List.Count != rssdatalist.Count)
                {
                    diff = true;

                }
                else
                {
                    for (int i = 0; i < data.List.Count; i++)
                    {
                        if (rssdatalist[i].publishdate != data.List[i].publishdate)
                        {
                            diff = true;
                            break;
                        }
                    }
                }


                // Because the new list is stored before the ping, a failure inside pingcb or the
                // logging still leaves it as the baseline, so the next check returns 0 for the
                // same items.
                rssdatalist = data.List;

                if (diff)
                {
                    //Pingerを呼び出し
                    if (Auto)
                    {
                        pingcb(data.Params[0], data.Params[1], data.Params[2], data.Params[3]);
                        string log = "";
                        date = APP.Utility.obj.util.now_date;
                        log += date + " Rss更新取得" + "\r\n";
                        log += "title: " + data.Params[0] + "\r\n";
                        log += "home url: " + data.Params[1] + "\r\n";
                        log += "page url: " + data.Params[2] + "\r\n";
                        log += "rss url: " + data.Params[3] + "\r\n";
                        ctrllogcb(log);
                    }
                    else
                    {
                        pingcb(Params[0], Params[1], Params[2], Params[3]);
                        string log = "";
                        date = APP.Utility.obj.util.now_date;
                        log += date + " Rss更新取得" + "\r\n";
                        log += "title: " + Params[0] + "\r\n";
                        log += "home url: " + Params[1] + "\r\n";
                        log += "page url: " + Params[2] + "\r\n";
                        log += "rss url: " + Params[3] + "\r\n";
                        ctrllogcb(log);
                    }

                    logcb("RSS [" + Name + "] RSS更新を検知しました。");
                    return 1;
                }

                return 0;
            }
            catch (Exception ex)
            {
                // Unlike ForcePing, this path writes nothing to the error log.
                logcb("ERROR [" + Name + "] RSS取得に失敗しました。");
                ctrllogcb(APP.Utility.obj.util.now_date + ex.Message);
                return -1;
            }

        }

        /// <summary>
        /// Result of ParseData: Params holds title, home url, page url and feed url in that order,
        /// and List holds one record per feed item.
        /// </summary>
        public class RssData
        {
            public string[] Params;
            public List<Sub.RssData> List;

        };

        private RssData rss1read(String url)
        {
            try
            {
                // XmlReader.Create with a string fetches the document from that URI; the using
                // block disposes the reader once parsing ends.
                using (XmlReader reader = XmlReader.Create(url))
                {
                    skmFeedFormatters.Rss10FeedFormatter formatter = new Rss10FeedFormatter();
                    formatter.ReadFrom(reader);
                    return ParseData(formatter.Feed, 1);
                }
            }catch(Exception ex)
            {
                throw ex;
            }
        }

        private RssData rss2read(String url)
        {
            try
            {
                using (XmlReader reader = XmlReader.Create(url))
                {
                    // SyndicationFeed.Load reads RSS 2.0 and Atom 1.0, so an RSS 1.0 document
                    // usually fails here and falls through to rss1read.
                    return ParseData(SyndicationFeed.Load(reader), 2);
                }
            }catch(Exception ex)
            {
                throw ex;
            }
        }

        //feedデータのパース
        private RssData ParseData(SyndicationFeed feed,int rss)
        {

            string title = "";
            string home = "";
            string page = "";
            string rss_full = "";
            bool first = false;

            List<Sub.RssData> list = new List<Sub.RssData>();

            // These values serve as the result for a feed with no items; page then stays empty.
            title = feed.Title.Text;
            if (feed.Links.Count > 0)
            {
                home = feed.Links[0].Uri.ToString();
            }
            rss_full = Url;

            foreach (SyndicationItem item in feed.Items)
            {
                // PublishDate is a DateTimeOffset; converting it to local time keeps the stored
                // dates comparable from one fetch to the next.
                DateTime time = item.PublishDate.LocalDateTime;

                // Only the first item sets the page url and refreshes title and home.
                if(!first)
                {
                    first = true;
                    title = feed.Title.Text;
                    if (feed.Links.Count > 0)
                    {
                        home = feed.Links[0].Uri.ToString();
                    }

                    if (item.Links.Count > 0)
                    {
                        page = item.Links[0].Uri.ToString();
                        bool find = false;
                        // A canonical link wins at once; otherwise the last alternate link wins.
                        // For example, links alternate A then alternate B give B, and alternate A
                        // then canonical C give C.
                        foreach (SyndicationLink node in item.Links)
                        {
                            if (node.RelationshipType == "canonical")
                            {
                                find = true;
                                page = node.Uri.ToString();                               
                                break;
                            }
                            else if (node.RelationshipType == "alternate")
                            {
                                find = true;
                                page = node.Uri.ToString();
                            }
                        }
                        // Fallback when neither relationship was found: the first link matching
                        // this test replaces the first-link default from above; with no match,
                        // that default stays.
                        if (!find)
                        {
                            foreach (SyndicationLink node in item.Links)
                            {
                                if (node.RelationshipType == "")
                                {
                                    page = node.Uri.ToString();
                                    break;
                                }
                            }
                        }
                    }
                    // The feed url entry is always this item's own Url, never a link taken from
                    // the feed.
                    rss_full = Url;
                }

                Sub.RssData data = new Sub.RssData();
                data.publishdate = time;

                // Title and summary are read in separate try blocks so that a failure in either is
                // logged and the item is still added with the other fields.
                try
                {
                    if (item.Title != null)
                    {
                        data.Title = item.Title.Text;
                    }
                }
                catch (Exception ex2)
                {
                    APP.Proc.obj.errlog.WriteErrorLog(ex2.Message);
                }

                    try
                {
                    if (item.Summary != null)
                    {
                        data.Text = item.Summary.Text;
                    }
                }catch(Exception ex2)
                {
                    APP.Proc.obj.errlog.WriteErrorLog(ex2.Message);
                }

                // An item's own link is simply its first link, unlike the relationship-based
                // choice made for the page url.
                if(item.Links.Count>0)
                {
                    data.link= item.Links[0].Uri.ToString();
                }

                data.id = item.Id;

                list.Add(data);
            }
            

            RssData data_out = new RssData();
            // The order here must match the pingcb parameters and the Params indexes read by both
            // check methods.
            data_out.Params = new string[4] { title, home, page, rss_full };
            data_out.List = list;
            return data_out;
        }

    }
}

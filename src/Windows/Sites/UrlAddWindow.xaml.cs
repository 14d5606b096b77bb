/*
 * Window for sending weblog update pings and managing the saved ping list. `Sousin` builds an
 * XML-RPC call from the four parameter text boxes, POSTs it to a URL and adds the parsed reply to
 * the log box. The send buttons check the typed URL and send to it. The add buttons store the URL
 * in the shared ping data, save and reload the list, and the list buttons send to or remove the
 * selected entry.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using System.Net;
using System.Security;
using System.Web;
using Pinger.APP;
using Pinger.Items.PingData;

namespace Pinger.Windows.Sites
{
    /// <summary>
    /// UrlAddWindow.xaml の相互作用ロジック
    /// </summary>
    public partial class UrlAddWindow : Window
    {
        public UrlAddWindow()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // Fills the parameter boxes with sample values before the list of saved entries is
                // loaded.
                txt_p1.Text = "OblaTro";
                txt_p2.Text = "http://blog.example/";
                txt_p3.Text = "http://blog.example/static/prog/1.htm";
                txt_p4.Text = "http://blog.example/static/rss.htm";
                LoadList();
            }
            catch (Exception ex)
            {
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

        }

        /// <summary>
        /// Rebuilds the list box from the values in the shared ping data dictionary, so the
        /// displayed items are the stored objects themselves.
        /// </summary>
        void LoadList()
        {
            try
            {
                listBox1.Items.Clear();
                foreach (var it in Pinger.APP.Static.obj.Pingdata.pingdatalist)
                {
                    listBox1.Items.Add(it.Value);
                }
            }
            catch (Exception ex)
            {
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        // クリアボタン

        private void button3_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                txt_log.Text = "";
                txt_url.Text = "";
            }
            catch (Exception ex)
            {
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// Builds an XML-RPC body by hand. With `extend` true it calls `weblogUpdates.extendedPing`
        /// with all four parameter boxes. Otherwise it calls `weblogUpdates.ping` with only the
        /// first two. Each value is escaped with `SecurityElement.Escape` so markup characters in
        /// the text stay valid XML.
        /// </summary>
        private void Sousin(string url, bool extend)
        {
            try
            {
                // Starts empty so the parsed result can be added to it below.
                string resultDecoded = "";

                System.Net.WebRequest request; // Requestの作成
                request = System.Net.WebRequest.Create(url);

                // POSTするXMLデータの作成
                string Data;
                
                Data = @"<?xml version=""1.0""?><methodCall>";
                if (extend)
                {

                    Data += @"<methodName>weblogUpdates.extendedPing</methodName><params>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p1.Text) + "</value></param>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p2.Text) + "</value></param>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p3.Text) + "</value></param>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p4.Text) + "</value></param>";
                    Data += "</params></methodCall>";
                }
                else
                {
                    Data += "<methodName>weblogUpdates.ping</methodName><params>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p1.Text) + "</value></param>";
                    Data += @"<param><value>" + SecurityElement.Escape(this.txt_p2.Text) + "</value></param>";
                    Data += "</params></methodCall>";
                }
                // byte配列に変換
                byte[] postData = Encoding.UTF8.GetBytes(Data);
        
                // Methodの指定
                request.Method = "POST";

                // ContentType の指定
                request.ContentType = "text/xml; charset=UTF-8";

                // ContentLength（データサイズ）の指定
                request.ContentLength = postData.Length;

                // Requestに書き込むストリームを取得
                Stream reqStream = request.GetRequestStream();

                // データを書き込む
                reqStream.Write(postData, 0, postData.Length);

                // ストリームを閉じる
                reqStream.Close();

                // 受信したデータを表示する
                WebResponse result = request.GetResponse();
                // The reply is read as UTF-8, HTML-decoded, and then passed to the shared result
                // parser. Only the parser's output reaches the log.
                Stream webStream = result.GetResponseStream();
                StreamReader reader = new StreamReader(webStream, Encoding.UTF8);
                string resultEncoded = reader.ReadToEnd();

                // - エンコードされている文字を元に戻す -
                resultDecoded += Pinger.APP.Utility.obj.xmlparser.ReadResult(HttpUtility.HtmlDecode(resultEncoded));

                // Closing the reader also closes the response stream it wraps.
                reader.Close();

                this.txt_log.Text += resultDecoded;
            }
            catch (Exception e)
            {
                // Network and parse errors are shown in the log box with a line break, as well as
                // written to the error log.
                txt_log.Text += e.Message + "\r\n";
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(e.Message);
            }
        }

        // 通常
        private void button1_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The URL is checked before anything is sent, so an exception from the check shows
                // a message box and skips the send. This button sends the extended form.
                Static.obj.Pingdata.checkUrl(txt_url.Text);
                Sousin(txt_url.Text, true);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

        }

        // クリック
        private void button2_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same check, then the two-parameter form.
                Static.obj.Pingdata.checkUrl(txt_url.Text);
                Sousin(txt_url.Text, false);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        // 通常
        private void button4_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Stores the URL with the flag true, saves the settings at once, then reloads the
                // list so the new entry appears.
                Static.obj.Pingdata.add2(txt_url.Text, true);
                Static.obj.Save();
                LoadList();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        // クリック
        private void button5_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same as the button above, but with the flag false.
                Static.obj.Pingdata.add2(txt_url.Text,false);
                Static.obj.Save();
                LoadList();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        private void button6_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Does nothing when no entry is selected.
                if (this.listBox1.SelectedItem == null)
                {
                    return;
                }

                pingitem p = (pingitem)this.listBox1.SelectedItem;
                // The entry's fourth flag chooses between the extended and the plain form of the
                // call.
                Sousin(p.URL,p.parms[3]);
            }
            catch (Exception ex)
            {
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        // 削除
        private void button7_Click(object sender, RoutedEventArgs e)
        {
            // Does nothing when no entry is selected.
            if (this.listBox1.SelectedItem == null)
            {
                return;
            }

            pingitem p = (pingitem)this.listBox1.SelectedItem;
            // Deletes only after the user confirms with OK. The entry is taken out of both the
            // list box and the shared ping data by its name, and this handler does not call
            // `Save`.
            if (MessageBox.Show(p.Name + "を削除します、よろしいですか？", "", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
            {
                listBox1.Items.Remove(p);
                Pinger.APP.Static.obj.Pingdata.Remove(p.Name);
            }
            
        }
    }
}

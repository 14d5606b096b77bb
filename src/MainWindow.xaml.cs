/*
 * Shows the watched sites and ping targets as child controls, built from the saved settings in
 * Init and added later through dialogs. After each addition, Settingwacher.Proc is called. The
 * window hands LogWrite and CallPinger to those controls as delegates. Both can run off the UI
 * thread, so they reach the controls only through Dispatcher.Invoke. A tray icon shows balloons
 * and is disposed when the window closes. Failures go to the error log instead of reaching WPF.
 */
using System;
using System.Collections.Generic;
using System.Windows;

using Pinger.Controls;
using Pinger.Items.URL;
using Pinger.Net;
using Pinger.Windows.SendPing;
using Pinger.Windows.URL;

namespace Pinger
{
	/// <summary>
	/// MainWindow.xaml の相互作用ロジック
	/// </summary>
	public partial class MainWindow : Window
	{
        /// <summary>
        /// ログ書き込み関数の型
        /// </summary>
        public delegate void LogWriterFunc(string log);
        /// <summary>
        /// ping送信関数の型。引数はブログ名、ブログアドレス、記事アドレス、RSSアドレス
        /// </summary>
        public delegate void CallPingerFunction(string title, string home, string page, string rss);

        /// <summary>
        /// 現在のウィンドウ。サービス開始前に設定される。null のままだと Errlog が自分を呼び続ける。
        /// </summary>
        public static MainWindow CurretWindow;

        /// <summary>
        /// タスクトレイのアイコン、バルーン表示に使う
        /// </summary>
        private System.Windows.Forms.NotifyIcon notifyicon = new System.Windows.Forms.NotifyIcon();

		public MainWindow()
		{
			this.InitializeComponent();
            // Set in the constructor, so it points at the window as soon as the window is created.
            CurretWindow = this;
            // A NotifyIcon without an Icon does not appear in the tray, so the icon is set before
            // Visible.
            this.notifyicon.Icon = System.Drawing.SystemIcons.Application;
            this.notifyicon.Text = "Pinger";
            this.notifyicon.Visible = true;
		}

        /// <summary>
        /// 保存された設定から監視サイトとping送信先を表示する
        /// </summary>
        public void Init()
        {
            try
            {
                // Reads Static.obj.Settng, so Static.Start must have run first. If Settng is null,
                // the exception is caught and logged, and the lists stay empty.
                foreach (UrlItem item in APP.Static.obj.Settng.urls)
                {
                    this.st_urls.Children.Add(new UrlCtrl(item, this.CallPinger, this.LogWrite));
                }
                foreach (SendPing ping in APP.Static.obj.Settng.pings)
                {
                    this.st_ping.Children.Add(new PingCtrl(ping, this.LogWrite));
                }
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// メインのログ。どのスレッドからでも書ける。新しい行が上。
        /// </summary>
        public void LogWrite(string log)
        {
            try
            {
                // Invoke is synchronous, so the caller waits until the text has changed. On the UI
                // thread it simply runs inline.
                this.Dispatcher.Invoke(new Action(() =>
                {
                    // Each entry is put in front: writing "A" and then "B" shows B's line above
                    // A's line, each line led by the current time.
                    this.txt_log.Text = APP.Utility.obj.util.now_date + log + "\r\n" + this.txt_log.Text;
                }));
            }
            catch (Exception)
            {
                // Errlog はここへ書くので、ここでは Errlog を呼ばない
            }
        }

        /// <summary>
        /// タスクトレイのバルーン表示
        /// </summary>
        public void ShowBallon(string title, string text, bool error)
        {
            try
            {
                // The balloon is asked to stay for 5000 ms. The error flag only chooses between
                // the error icon and the info icon.
                this.notifyicon.ShowBalloonTip(5000, title, text,
                    error ? System.Windows.Forms.ToolTipIcon.Error : System.Windows.Forms.ToolTipIcon.Info);
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// 有効なping送信先すべてへ送信する。UrlThread の作業スレッドからも呼ばれる。
        /// </summary>
        public void CallPinger(string title, string home, string page, string rss)
        {
            try
            {
                // 送信先の一覧は UI スレッドで取り出す
                List<SendPing> pings = new List<SendPing>();
                // Children belongs to the UI thread, so only the list copy is made there. Every
                // child is cast to PingCtrl, so any other kind of child would throw here.
                this.Dispatcher.Invoke(new Action(() =>
                {
                    foreach (PingCtrl p in this.st_ping.Children)
                    {
                        pings.Add(p.ping);
                    }
                }));
                foreach (SendPing ping in pings)
                {
                    // Disabled targets stay in the list but are skipped.
                    if (ping.Able)
                    {
                        // Send only queues the work on the thread pool, so this loop does not wait
                        // for any network reply.
                        ping.Send(title, home, page, rss);
                    }
                }
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// 監視サイト追加
        /// </summary>
        private void btn_addurl_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                UrlItem item = new UrlItem();
                item.Initialized();
                RssUrlWindow win = new RssUrlWindow();
                win.Owner = this;
                // ShowDlg returns the same object it was given, edited in place only when OK was
                // pressed.
                item = win.ShowDlg(item);
                if (win.Canceled)
                {
                    // On cancel, nothing is added and the watcher is not called.
                    return;
                }
                this.st_urls.Children.Add(new UrlCtrl(item, this.CallPinger, this.LogWrite));
                // Runs only after a control has actually been added.
                APP.Proc.obj.Settingwacher.Proc();
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// ping送信先追加
        /// </summary>
        private void btn_addping_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PingInitializeWindow win = new PingInitializeWindow();
                win.Owner = this;
                // The dialog gets the main log callback, which goes on to the new SendPing.
                SendPing ping = win.ShowDlg(this.LogWrite);
                if (win.Canceled)
                {
                    return;
                }
                this.st_ping.Children.Add(new PingCtrl(ping, this.LogWrite));
                APP.Proc.obj.Settingwacher.Proc();
            }
            catch (Exception ex)
            {
                APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// Disposing the icon removes it from the tray; otherwise it would remain after the program
        /// ends.
        /// </summary>
        private void Window_Closed(object sender, EventArgs e)
        {
            // 残ったアイコンがタスクトレイに残らないように
            this.notifyicon.Dispose();
        }
	}
}

/*
 * A WPF control that shows one RSS URL entry, checks it for updates on a shared tick and keeps its
 * own text log. The constructor hands the item its ping and log callbacks, subscribes EventTick to
 * the URL thread's TickEvent and registers AutoTextCut on the shared timer. The delete button
 * undoes both registrations, and so does the finalizer. Tick checks three gates: the item's
 * enabled flag, its own next-check time, and a static time shared by every instance. It then calls
 * CheckRss and applies the result on the control's dispatcher, choosing the next check time from
 * the outcome.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Controls;
using System.Windows;
using Microsoft.Win32;

namespace Pinger.Controls
{
    /// <summary>
    /// UrlCtrl.xaml の相互作用ロジック
    /// </summary>
    public partial class UrlCtrl : UserControl
    {
        private MainWindow.LogWriterFunc MWLogFunc;
        /// <summary>
        /// Pingの送信関数
        /// </summary>
        public MainWindow.CallPingerFunction Pingerfunc { get; set; }
        /// <summary>
        /// URL情報オブジェクト
        /// </summary>
        public Items.URL.UrlItem Urlitem { get; set; }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="_url">URL情報オブジェクト</param>
        /// <param name="_pingcb">Ping送信処理</param>
        public UrlCtrl(Items.URL.UrlItem _url,MainWindow.CallPingerFunction _pingcb,MainWindow.LogWriterFunc _logcb)
        {
            this.InitializeComponent();
            try
            {
                this.Pingerfunc = _pingcb;
                this.Urlitem = _url;
                // The item gets this control's LogWriter next to the main window log, so it can
                // write both to the shared log and to this entry's text box.
                this.Urlitem.logcb = _logcb;
                this.MWLogFunc = _logcb;
                this.Urlitem.pingcb = _pingcb;
                this.Urlitem.ctrllogcb = this.LogWriter;
                // Runs before the Checked and Unchecked handlers are attached, so setting
                // IsChecked here does not set the save flag.
                this.NameChange();
                //イベント設定
                APP.Utility.obj.urlthd.TickEvent += new EventHandler(this.EventTick);
                this.lbl_status.Content = "status: 待機中";
                this.txt_urllog.Visibility = Visibility.Collapsed;
                // 1000 * 60 * 5 = 300000 ms, so the log is trimmed every five minutes.
                APP.Utility.obj.timer.Rgst(this.AutoTextCut, 1000 * 60 * 5);
                // One handler serves both events because it reads the checkbox state rather than
                // the event type.
                this.chk_able.Checked += new RoutedEventHandler(this.chk_able_Checked);
                this.chk_able.Unchecked += new RoutedEventHandler(this.chk_able_Checked);
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }

        void chk_able_Checked(object sender, RoutedEventArgs e)
        {
            try
            {
                // GetValueOrDefault turns an indeterminate (null) checkbox into false.
                this.Urlitem.Able = chk_able.IsChecked.GetValueOrDefault() == true;
                // Only raises the watcher's save flag; nothing is written to disk here.
                APP.Proc.obj.Settingwacher.saveflg = true;
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// デストラクタ
        /// </summary>
        ~UrlCtrl()
        {
            try
            {
                // A new delegate with the same target and method counts as equal, so this removes
                // the one added in the constructor.
                APP.Utility.obj.urlthd.TickEvent -= new EventHandler(this.EventTick);
                // The timer keys its dictionary by delegate, and delegate equality lets this new
                // delegate find the registered entry.
                APP.Utility.obj.timer.Remove(this.AutoTextCut);
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
        /// <summary>
        /// LogWriter puts new lines on top, so keeping the first 80 keeps the newest. With 150
        /// lines the text drops to 80 lines; with exactly 100 nothing changes.
        /// </summary>
        public void AutoTextCut()
        {
            try
            {
                var buf = this.txt_urllog.Text.Split(new string[] { "\r\n" }, StringSplitOptions.None);
                StringBuilder sb = new StringBuilder();
                if (buf.Length > 100)
                {
                    for (int i = 0; i < 80; i++)
                    {
                        sb.Append(buf[i] + "\r\n");
                    }
                    this.txt_urllog.Text = sb.ToString();
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// 再びRSSをチェックする最低秒数
        /// </summary>
        public static DateTime beforerenewtime = DateTime.Now;
        public void EventTick(object o, EventArgs e)
        {
            try
            {
                // While the URL thread is flagged as stopped, no entry is checked.
                if (APP.Utility.obj.urlthd.ThdStop)
                {
                    return;
                }
                // A control taken out of its panel by the delete button has no parent and is
                // skipped.
                if (this.Parent == null)
                {
                    return;
                }
                Tick();
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
                // 300000 ms puts the next attempt five minutes away.
                this.Urlitem.Beforetime = DateTime.Now.AddMilliseconds(300000);
            }
        }

        public void Tick()
        {
            if (!this.Urlitem.Able)
            {
                return;
            }

            //監視間隔を過ぎたか
            if (this.Urlitem.Beforetime > DateTime.Now)
            {
                return;
            }
            // beforerenewtime is static, so one detected update holds back every entry. It starts
            // at the time the type is first used, so the first checks are not blocked.
            if (beforerenewtime > DateTime.Now)
            {
                return;
            }

            Int32 result;
            try
            {
                // The result branches below read it as: -1 for failure, 1 for an update, anything
                // else for no change. A thrown exception is treated as -1.
                result = this.Urlitem.CheckRss();
            }
            catch (Exception err)
            {
                result = -1;
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
            // Invoke is synchronous, so Tick returns only after the labels and times are updated
            // on the control's thread.
            this.Dispatcher.Invoke(new Action(() =>
            {
                try
                {
                    // 結果吸出し
                    if (result == -1)
                    {
                        this.lbl_status.Content = "status: 失敗 " + Pinger.APP.Utility.obj.util.now_date;
                        // A failure retries after RssCheckInterval minutes (5 after
                        // AppSetting.Init).
                        this.Urlitem.Beforetime = DateTime.Now.AddMinutes(APP.Static.obj.Settng.appsetting.RssCheckInterval);
                    }
                    else if (result == 1)
                    {
                        MainWindow.CurretWindow.ShowBallon("Pinger", APP.Utility.obj.util.now_date + " - " + this.Urlitem.Name + "\r\n更新を検知しました。", false);
                        this.lbl_status.Content = "status: 更新 " + Pinger.APP.Utility.obj.util.now_date;
                        // Suppose an update is found at 10:00, Timespan is 2 and GlobalInterval is
                        // 60. This entry waits until 12:00, and every entry waits until 11:00.
                        this.Urlitem.Beforetime = DateTime.Now.AddHours(this.Urlitem.Timespan);
                        beforerenewtime = DateTime.Now.AddMinutes(APP.Static.obj.Settng.appsetting.GlobalInterval);
                        // Saves straight away, unlike the checkbox handler, which only raises the
                        // save flag.
                        Pinger.APP.Static.obj.Save();
                    }
                    else
                    {
                        this.Urlitem.Beforetime = DateTime.Now.AddMinutes(APP.Static.obj.Settng.appsetting.RssCheckInterval);
                        this.LogWriter(APP.Utility.obj.util.now_date + " - RSSに変更はありませんでした。");
                    }
                }
                catch (Exception err)
                {
                    APP.Proc.obj.errlog.WriteErrorLog(err.Message);
                    // An error in the result handling also defers this entry by five minutes.
                    this.Urlitem.Beforetime = DateTime.Now.AddMilliseconds(300000);
                }
            }));

            
        }
        /// <summary>
        /// Refreshes the label and checkbox from Urlitem. After construction, a changed IsChecked
        /// also fires chk_able_Checked, which updates Able and raises the save flag.
        /// </summary>
        public void NameChange()
        {
            try
            {
                this.lbl_name.Content = this.Urlitem.Name;
                this.chk_able.IsChecked = this.Urlitem.Able;
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
 
        private void button2_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Windows.URL.RssUrlWindow win = new Pinger.Windows.URL.RssUrlWindow();
                win.Owner = Application.Current.MainWindow;
                // Urlitem becomes whatever the dialog returns, and the label is refreshed from it.
                this.Urlitem = win.ShowDlg(this.Urlitem);
                this.NameChange();
                Pinger.APP.Static.obj.Save();
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (MessageBox.Show(this.Urlitem.Name + "を削除します。\r\nよろしいですか？", "確認", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                {
                    // The cast assumes a StackPanel parent; any other parent throws, and the error
                    // is logged.
                    StackPanel sp = (StackPanel)this.Parent;
                    sp.Children.Remove(this);
                    // The URL thread and the timer let go of the deleted control, which would
                    // otherwise stay alive for the whole session.
                    APP.Utility.obj.urlthd.TickEvent -= new EventHandler(this.EventTick);
                    APP.Utility.obj.timer.Remove(this.AutoTextCut);
                    // Here the item is only disabled. Settingwacher.Proc is then called directly
                    // instead of raising saveflg.
                    this.Urlitem.Able = false;
                    APP.Proc.obj.Settingwacher.Proc();
                }
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }

        /// <summary>
        /// Prepends the line through Dispatcher.Invoke, so Urlitem can call it from a non-UI
        /// thread. Newest entries stay on top for AutoTextCut.
        /// </summary>
        public void LogWriter(String _log)
        {
            try
            {
                this.Dispatcher.Invoke(new Action(() =>
                {
                    this.txt_urllog.Text = _log + "\r\n" + this.txt_urllog.Text;
                }));
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }

        }

        /// <summary>
        /// The log box starts collapsed (see the constructor); each click flips it.
        /// </summary>
        private void button3_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (this.txt_urllog.Visibility == Visibility.Collapsed)
                {
                    this.txt_urllog.Visibility = Visibility.Visible;
                }
                else
                {
                    this.txt_urllog.Visibility = Visibility.Collapsed;
                }
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }

        private void button4_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Sends a ping only after the user confirms, whatever the update state or timers.
                if (MessageBox.Show("強制的にPingを送信します\r\nよろしいですか？", "確認", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                {
                    this.Urlitem.ForcePing();
                }
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
    }
}

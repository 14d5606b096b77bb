/*
 * A user control that shows one SendPing destination: its name, an enable checkbox and a
 * collapsible log of send results. The constructor hooks the ping object's log callbacks, with
 * result lines arriving through PingLogWrite, and registers AutoTextCut with the shared timer to
 * keep that log short. Toggling the checkbox writes Able back to the ping and flags the settings
 * for saving. The edit button replaces the ping with the dialog's result and saves. The delete
 * button removes the control from its StackPanel and unregisters the timer callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Threading;


using Pinger.APP;
using Pinger.Net;
using Pinger.Windows.SendPing;
using System.Windows.Threading;

using Pinger.Items.Util;

namespace Pinger.Controls
{
	/// <summary>
	/// PingCtrl.xaml の相互作用ロジック
	/// </summary>
	public partial class PingCtrl : UserControl
	{
        /// <summary>
        ///  ping
        /// </summary>
        public SendPing ping { get; set; }

        private Thread thd;
        /// <summary>
        /// PingCtrl
        /// </summary>
        public PingCtrl(SendPing _ping, MainWindow.LogWriterFunc _logcb)
		{
			this.InitializeComponent();
            try
            {
                this.ping = _ping;
                this.ping.logcb = _logcb;

                this.ping.pinglogcb = PingLogWrite;

                txt_log.Visibility = Visibility.Collapsed;

                // ChangeName runs before the Checked and Unchecked handlers are attached, so
                // setting the checkbox from the loaded value here does not mark the settings for
                // saving.
                ChangeName();
                // The timer calls AutoTextCut until the control is deleted.
                Pinger.APP.Utility.obj.timer.Rgst(AutoTextCut, 0);
                chk_able.Checked += new RoutedEventHandler((s,e) => {
                    try
                    {
                        this.ping.Able = true;
                        Proc.obj.Settingwacher.saveflg = true;
                    }catch (Exception ) { }
                });
                chk_able.Unchecked += new RoutedEventHandler((s, e) =>
                {
                    try
                    {
                        this.ping.Able = false;
                        Proc.obj.Settingwacher.saveflg = true;
                    }
                    catch (Exception ) { }
                });
            }
            catch
            (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        ~PingCtrl()
        {
            try
            {
                Pinger.APP.Utility.obj.timer.Remove(AutoTextCut);
            }
            catch (Exception)
            {
            }

        }
        /// <summary>
        /// New lines are prepended, so the first split segments are the newest. Example: with 101
        /// segments the text is rebuilt from segments 0 to 79, each followed by CRLF. Trimming then
        /// waits until the count passes 100 again, so it happens about once per 20 new lines rather
        /// than on every timer call.
        /// </summary>
        public void AutoTextCut()
        {
            try
            {
                string[] strs = this.txt_log.Text.Split(new string[] { "\r\n" }, StringSplitOptions.None);
                StringBuilder sb = new StringBuilder();
                if (strs.Length > 100)
                {
                    // With more than 100 segments, indexes 0 to 79 always exist.
                    for (int i = 0; i < 80; i++)
                    {
                        sb.Append(strs[i] + "\r\n");
                    }
                    this.txt_log.Text = sb.ToString();
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// 送信オブジェクトを上書きする
        /// </summary>
        /// <param name="_p"></param>
        public void SettingPing(SendPing _p)
        {
            try
            {
                // Only the reference changes; the callbacks, label and checkbox set up in the
                // constructor are left as they are.
                this.ping = _p;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// pingの送信結果を表示するコントロールへ
        /// </summary>
        public void PingLogWrite(string log)
        {
            try
            {
                // Invoke runs the update on the control's UI thread and waits for it, so a sending
                // thread can call this directly; the new line goes on top.
                this.Dispatcher.Invoke(new Action(() =>
                {
                    try
                    {
                        this.txt_log.Text = log + "\r\n" + this.txt_log.Text;
                    }
                    catch (Exception ex)
                    {
                        Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
                    }
                }));
            }
            catch (Exception ex)
            {
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }
        /// <summary>
        /// ログ表示開閉
        /// </summary>
		private void button3_Click(object sender, RoutedEventArgs e)
		{
            try
            {
                if (this.txt_log.Visibility == System.Windows.Visibility.Collapsed)
                {
                    this.txt_log.Visibility = System.Windows.Visibility.Visible;
                }
                else
                {
                    this.txt_log.Visibility = System.Windows.Visibility.Collapsed;
                }
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// 名前の更新
        /// </summary>
        private void ChangeName()
        {
            try
            {
                this.lbl_name.Content = this.ping.Name;
                this.chk_able.IsChecked = this.ping.Able;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

        }

        private void button2_Click(object sender, RoutedEventArgs e)
		{
            try
            {
                SendPingSetting s = new SendPingSetting();
                s.Owner = App.Current.MainWindow;
                // The dialog's returned SendPing replaces the current one. Because the checkbox
                // handlers are already attached at this point, ChangeName changing IsChecked also
                // sets Able and the save flag.
                this.ping = s.ShowSetting(this.ping);
                // The label and checkbox show the edited values.
                ChangeName();
                Static.obj.Save();
            }catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        private void button1_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				// Deletion happens only when the user answers OK; Cancel leaves everything
				// unchanged.
				if (MessageBox.Show(this.ping.Name+"を削除します\r\nよろしいですか？",
					"確認",MessageBoxButton.OKCancel) == MessageBoxResult.OK)
				{
					if (this.Parent != null)
					{
                        // The cast assumes the control sits in a StackPanel; any other parent
                        // throws, the exception is ignored, and the control stays in place.
                        StackPanel parent =  (StackPanel)this.Parent;
						parent.Children.Remove(this);
                        // The timer's hold on AutoTextCut would keep the deleted control alive.
                        Pinger.APP.Utility.obj.timer.Remove(AutoTextCut);
                        Proc.obj.Settingwacher.Proc();
					}
				}
			}catch(Exception ){}
		}
	}
}

/*
 * Modal dialog that edits a `SendPing`'s name, target, method and four parameter flags.
 * `ShowSetting` copies the values into the controls, blocks in `ShowDialog`, and writes the edits
 * back only when OK ended the dialog. The closing check refuses any close while the name box is
 * empty.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using System.Web;


namespace Pinger.Windows.SendPing
{
    /// <summary>
    /// SendPingSetting.xaml の相互作用ロジック
    /// </summary>
    public partial class SendPingSetting : Window
    {
        public SendPingSetting()
        {
            InitializeComponent();
        }

        // パラメーターのOKフラグ
        bool OKflg = false;

        /// <summary>
        /// Returns the same object it was given, changed in place when OK was pressed. `UseParams`
        /// needs at least four entries.
        /// </summary>
        public Pinger.Net.SendPing ShowSetting(Pinger.Net.SendPing d)
        {
            try
            {
                this.txt_name.Text = d.Name;
                this.txt_url.Text = d.PingTarget;
                this.txt_method.Text = d.Method;
                chk_param1.IsChecked = d.UseParams[0];
                chk_param2.IsChecked = d.UseParams[1];
                chk_param3.IsChecked = d.UseParams[2];
                chk_param4.IsChecked = d.UseParams[3];

                // Blocks until the window closes, which is when the closing handler's validation
                // has already run.
                ShowDialog();

                if (OKflg)
                {
                    d.Name = this.txt_name.Text;
                    d.PingTarget = this.txt_url.Text;
                    d.Method = this.txt_method.Text;
                    d.UseParams[0] = chk_param1.IsChecked == true;
                    d.UseParams[1] = chk_param2.IsChecked == true;
                    d.UseParams[2] = chk_param3.IsChecked == true;
                    d.UseParams[3] = chk_param4.IsChecked == true;
                }
                return d;
            }
            catch (Exception ex)
            {
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
                // Logs the error, then passes it back to the caller.
                throw ex;
            }
        }


        // 閉じるボタン

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            // Still goes through `Window_Closing`, so an empty name keeps the dialog open here
            // too.
            Close();
        }




        // ウィンドウ　閉じ　時
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            try
            {
                // An empty name cancels the close and clears `OKflg`, so the dialog stays open and
                // nothing is copied back until a name is entered.
                if (this.txt_name.Text == "")
                {
                    throw new Exception("名前が空です。");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                e.Cancel = true;
                OKflg = false;
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        // OKボタン
        private void button2_Click(object sender, RoutedEventArgs e)
        { 
            try
            {
                // The flag must be set before `Close`, because `ShowSetting` reads it once
                // `ShowDialog` returns, after any reset made by the closing check.
                OKflg = true;
                Close();
            }
            catch (Exception ex)
            {
                // デバッグ情報
                Pinger.APP.Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }



    }
}

/*
 * Dialog that edits a UrlItem. ShowDlg copies the item's fields into the controls, shows the
 * window modally, and copies the fields back only when OK was pressed. Canceled starts as true,
 * and only the OK button sets it to false before closing. Closing through the title bar or the
 * cancel button therefore counts as cancel. Window_Closing checks the input only for an OK close.
 * On bad input it keeps the window open and sets Canceled back to true.
 */
using System;
using System.Windows;

using Pinger.APP;
using Pinger.Items.URL;

namespace Pinger.Windows.URL
{
	/// <summary>
	/// RssUrlWindow.xaml の相互作用ロジック
	/// 監視サイトの設定ダイアログ
	/// </summary>
	public partial class RssUrlWindow : Window
	{
        /// <summary>
        /// キャンセルされたかのフラグ
        /// </summary>
		public bool Canceled = true;

		public RssUrlWindow()
		{
			this.InitializeComponent();
		}

        /// <summary>
        /// ダイアログ表示。OK のときだけ渡された item を書き換え、どちらでも item を返す。
        /// item のコールバックはそのまま残る。
        /// </summary>
        public UrlItem ShowDlg(UrlItem item)
        {
            try
            {
                this.txt_name.Text = item.Name;
                this.txt_url.Text = item.Url;
                this.txt_timespan.Text = item.Timespan.ToString();
                this.chk_able.IsChecked = item.Able;
                this.chk_auto.IsChecked = item.Auto;
                // Params must hold at least four entries, or this throws before the dialog opens.
                this.txt_p1.Text = item.Params[0];
                this.txt_p2.Text = item.Params[1];
                this.txt_p3.Text = item.Params[2];
                this.txt_p4.Text = item.Params[3];

                // Window_Closing が入力を確かめてから閉じる
                this.ShowDialog();

                if (!this.Canceled)
                {
                    item.Name = this.txt_name.Text;
                    item.Url = this.txt_url.Text;
                    // Parse cannot fail here for an OK close, because Window_Closing has already
                    // parsed the same text.
                    item.Timespan = Int32.Parse(this.txt_timespan.Text);
                    // IsChecked is a bool?, so a null state counts as false.
                    item.Able = this.chk_able.IsChecked == true;
                    item.Auto = this.chk_auto.IsChecked == true;
                    // A new array replaces Params instead of changing the old one.
                    item.Params = new string[] { this.txt_p1.Text, this.txt_p2.Text, this.txt_p3.Text, this.txt_p4.Text };
                }
                return item;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
                // Rethrows after logging, so the caller's catch, such as the one in MainWindow,
                // logs the same message again.
                throw ex;
            }
        }

        // OKボタン
		private void button1_Click(object sender, RoutedEventArgs e)
		{
            try
            {
                // Canceled must be false before Close, because Window_Closing reads it to decide
                // whether to check the input.
                this.Canceled = false;
                this.Close();
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
		}

        // キャンセルボタン
		private void button2_Click(object sender, RoutedEventArgs e)
		{
            try
            {
                this.Close();
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
		}

        /// <summary>
        /// OK で閉じるときは名前、URL、待機時間を確かめる。不正なら閉じずに知らせる。
        /// </summary>
		private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
                if (this.Canceled)
                {
                    // A cancel closes without any checks.
                    return;
                }
                if (this.txt_name.Text == "")
                {
                    throw new Exception("名前が空です");
                }
                Utility.obj.util.CheckUri(this.txt_url.Text);
                // Parsed only to check it: "abc" or an empty box is refused, while "-5" passes.
                Int32.Parse(this.txt_timespan.Text);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
				// Cancelling the close keeps the dialog open so the user can correct the input.
				e.Cancel = true;
                // もう一度 OK を押すまではキャンセル扱い
                this.Canceled = true;
                Proc.obj.errlog.WriteErrorLog(ex.Message);
			}
		}
	}
}

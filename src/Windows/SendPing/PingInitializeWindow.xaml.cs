/*
 * A modal dialog that builds a new SendPing from user input. The combo box lists the stored
 * destinations, and the reflect button copies the chosen one into the name, URL, method and flag
 * fields. ShowDlg creates and initializes the SendPing, shows the dialog, and fills the object
 * from the fields once it closes. Canceled stays true unless OK closed the dialog after
 * validation, and it tells the caller whether to keep the result.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;


using Pinger.Items.PingData;


using Pinger.APP;
using Pinger.Net;
namespace Pinger.Windows.SendPing
{
	/// <summary>
	///PingInitializeWindow.xaml の相互作用ロジック
	/// 
	/// pingオブジェクト初期化/設定ダイアログ
	/// </summary>
	public partial class PingInitializeWindow : Window
	{
        /// <summary>
        /// キャンセールされたかのフラグ
        /// </summary>
		public bool Canceled = true;
        /// <summary>
        /// コンストラクタ
        /// </summary>
		public PingInitializeWindow()
		{
			this.InitializeComponent();


            try
            {
                //コンボボックス初期化
                foreach(KeyValuePair<string,pingitem> item in Static.obj.Pingdata.pingdatalist)
                {
                    // The items are the pingitem objects themselves, so the selection can be cast
                    // back, and their ToString supplies the displayed name.
                    this.cmb_sets.Items.Add(item.Value);
                }
            }
            catch(Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

		}
        /// <summary>
        /// ダイアログ表示、戻り値としてpingオブジェクト
        /// </summary>
        public Pinger.Net.SendPing ShowDlg(MainWindow.LogWriterFunc func)
        {
            try
            {
                Pinger.Net.SendPing ping = new Pinger.Net.SendPing(func);
                ping.Initalize();

                // ShowDialog blocks until the window closes and the fields are read afterwards, so
                // a cancelled dialog still returns a filled object; the caller has to check
                // Canceled.
                this.ShowDialog();

                // UseParams follows the pingitem.parms order; the == true comparison turns an
                // unchecked or indeterminate box into false.
                ping.UseParams[0] = this.chk_title.IsChecked == true;
                ping.UseParams[1] = this.chk_homeurl.IsChecked == true;
                ping.UseParams[2] = this.chk_pageurl.IsChecked == true;
                ping.UseParams[3] = this.chk_rssurl.IsChecked == true;

                ping.Name = this.txt_name.Text;
                ping.Method = this.txt_method.Text;
                ping.PingTarget = this.txt_url.Text;

                //デフォルトで動かす
                ping.Able = true;

                return ping;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
                throw ex;
            }
        }

        /// <summary>
        /// pingオブジェクト初期化決定
        /// </summary>
		private void button2_Click(object sender, RoutedEventArgs e)
		{
            try
            {
                // Canceled is cleared before Close so that Window_Closing validates the input; the
                // close button leaves it true and skips validation.
                this.Canceled = false;
                this.Close();
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }

        /// <summary>
        /// ウィンドウ終了間際コールバック
        /// キャンセルされていないならば必要な項目が入力がされているかをチェックする
        /// </summary>
		private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
                if (this.Canceled)
                {
                    return;
                }
                else
                {
                    // The exception carries the message to the catch below, which shows it and
                    // refuses the close. Example: pressing OK with an empty name keeps the dialog
                    // open with its inputs intact.
                    if (this.txt_name.Text == "")
                    {
                        throw new Exception("名前が空です");
                    }
                }
                    
                
			}catch(Exception ex)
			{
				System.Windows.MessageBox.Show(ex.Message);
				//キャンセル
				e.Cancel = true;
                // A refused close sets Canceled again, so the dialog counts as accepted only when
                // OK closes it.
                this.Canceled = true;

                Proc.obj.errlog.WriteErrorLog(ex.Message);
			}
		}

        /// <summary>
        /// コンボボックスから送信先情報を引っ張り出してafterの部分へ代入する
        /// </summary>
        private void button1_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                
                //アイテムが選択されていない場合
                if (this.cmb_sets.SelectedItem == null) return;

                //選択されているpingitemを抽出し表示に反映させる
                pingitem item = (pingitem)this.cmb_sets.SelectedItem;
                this.txt_url.Text = item.URL;
                this.txt_name.Text = item.Name;
                this.txt_method.Text = item.Method;

                // parms needs at least four entries; a shorter array throws here after the text
                // fields are already filled, and the error is logged.
                this.chk_title.IsChecked = item.parms[0];
                this.chk_homeurl.IsChecked = item.parms[1];
                this.chk_pageurl.IsChecked = item.parms[2];
                this.chk_rssurl.IsChecked = item.parms[3];
                
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
        }


        private void button3_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Canceled is still true here, so Window_Closing lets the window close without
                // checking the name.
                this.Close();
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

        }

        /// <summary>
        /// コンボボックスに表示するテキスト
        /// </summary>
        public class PingItem
        {
            public override string ToString()
            {
                return this.Name;
            }
            public string Name = "";
        }
	}
}

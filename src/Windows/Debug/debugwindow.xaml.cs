/*
 * A window whose data grid shows the shared debug list of Tmp.obj.debugdatas, so rows added or
 * changed through DebugDatas.Insert appear while it is open. Closing detaches the grid from that
 * list.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using Pinger.APP;

namespace Pinger.Windows.Debug
{
	/// <summary>
	///DebugWindow.xaml の相互作用ロジック
	/// </summary>
	public partial class DebugWindow : Window
	{
        /// <summary>
        /// コンストラクタ
        /// </summary>
		public DebugWindow()
		{
			this.InitializeComponent();
            try
            {
                this.dataGrid1.ItemsSource = Pinger.APP.Tmp.obj.debugdatas.debuglist;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }
		}

        /// <summary>
        /// ウィンドウ終了コールバックこれしないとメモリ解放されないかも
        /// </summary>
		private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
            try
            {
                // Clearing ItemsSource drops the grid's binding to a list that lives on after the
                // window closes.
                this.dataGrid1.ItemsSource = null;
            }
            catch (Exception ex)
            {
                Proc.obj.errlog.WriteErrorLog(ex.Message);
            }

		}
	}
}

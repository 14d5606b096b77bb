/*
 * Code behind for a first-run notice window; the only logic is that its one button closes it.
 */
using System;
using System.Windows;

namespace Pinger.Windows.Initialize
{
	/// <summary>
	/// InitializeWindow.xaml の相互作用ロジック
	/// 初回起動の案内、AppSetting.Init から表示される
	/// </summary>
	public partial class InitializeWindow : Window
	{
		public InitializeWindow()
		{
			this.InitializeComponent();
		}

		private void button1_Click(object sender, RoutedEventArgs e)
		{
			this.Close();
		}
	}
}

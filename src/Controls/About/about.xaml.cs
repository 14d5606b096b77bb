/*
 * Code-behind for the About panel: it fills in the version title on load and opens the link and
 * mail labels when they are clicked. Each handler drops any exception, so a failure leaves the
 * panel unchanged.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Pinger.Controls.About
{
    /// <summary>
    /// about.xaml の相互作用ロジック
    /// </summary>
    public partial class about : UserControl
    {
        public about()
        {
            InitializeComponent();
        }

        private void Grid_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // バージョン情報取得
                System.Version ver = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
                lbl_title.Content = "Pinger Ver " + ver.Major + "." + ver.Minor;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The label text goes straight to the shell, which opens it with whatever program handles
        /// that kind of address.
        /// </summary>
        private void label3_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start((string)label3.Content);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adding "mailto:" in front makes the shell open a new mail addressed to the label text.
        /// </summary>
        private void label6_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start("mailto:" + label6.Content);
            }
            catch (Exception)
            {
            }
        }



    }
}

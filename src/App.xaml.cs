/*
 * Starts the application as a single instance and runs the startup and shutdown of the shared
 * services. Startup takes a named mutex, then starts the Utility, Static, Proc and Tmp objects in
 * that order, each in its own try so that one failure does not stop the rest. Only after that does
 * it initialize and show the main window. Exit releases the mutex and ends the same objects in the
 * order Proc, Static, Utility, Tmp.
 */
using System;
using System.Windows;
using System.Threading;

using Pinger;
using Pinger.Windows.SendPing;

namespace Pinger
{
	/// <summary>
	/// App.xaml の相互作用ロジック
	/// </summary>
	public partial class App : Application
	{
        /// <summary>
        /// Kept in a field so that the exit handler can release the same mutex that startup
        /// acquired.
        /// </summary>
        private System.Threading.Mutex Mutex;

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            APPStarts();
        }
        private void APPStarts()
        {
            this.Mutex = new System.Threading.Mutex(false, "Pinger416546548641");
            // WaitOne with a zero timeout does not block: it returns false at once when another
            // process holds a mutex of the same name, so a second instance shows the message and
            // exits.
            if (!this.Mutex.WaitOne(0, false))
            {
                System.Windows.MessageBox.Show("多重起動はできません。");
                System.Environment.Exit(0);
                return;
            }

            // The window is created before the services start, but Init and Show run only after
            // all four have been started.
            MainWindow window1 = new MainWindow();
            try
            {
                APP.Utility.obj.Start();
            }
            catch (Exception ){}

            
            try
            {
                APP.Static.obj.Start();
            }
            catch (Exception ){}

            try
            {
                APP.Proc.obj.Start();
            }
            catch (Exception ){}
            

            try
            {
                APP.Tmp.obj.Start();
            }
            catch (Exception ){}
            

            window1.Init();
            window1.Show();
        }

        private void Application_Exit(object sender, ExitEventArgs e)
        {
            APPExit();
        }
        private void APPExit()
        {
            // ReleaseMutex comes first; it requires the calling thread to own the mutex, which the
            // successful zero-timeout wait at startup gave it.
            this.Mutex.ReleaseMutex();
            try
            {
                // A failure while ending one object is ignored, so the remaining objects still get
                // their End call.
                APP.Proc.obj.End();
            }
            catch (Exception ) { }

            try
            {
                APP.Static.obj.End();
            }
            catch (Exception ) { }

            try
            {
                APP.Utility.obj.End();
            }
            catch (Exception ) { }
            
            try
            {
                APP.Tmp.obj.End();
            }
            catch (Exception ) { }
        }

        /// <summary>
        /// デバッグ期限を決める
        /// </summary>
        private void CheckDebugTerm()
        {
            try
            {

                #region バージョン情報
                //アセンブリから取得する
                System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
                //アセンブリのバージョン情報を取得する
                System.Version ver = asm.GetName().Version;

                //ビルド番号、２秒はRevision
                int day = ver.Build;
                int sec = ver.Revision * 2;

                DateTime StDay = new DateTime(2000, 01, 01);

                //構築日
                DateTime buildday = StDay.AddDays(day);

                //秒を加算
                DateTime buildsecond = buildday.AddSeconds(sec);

                //起動期限
                DateTime tem = buildsecond.AddDays(14);

                //起動期限が現在時刻より以前の場合　起動時間に達したら終了させる
                if (tem < System.DateTime.Now)
                {
                    MessageBox.Show("ビルドより一定期間経過しました。\r\n強制終了します。");
                    System.Environment.Exit(0);
                }
                else
                {
                    TimeSpan tsp = tem - System.DateTime.Now;
                    if (tsp.TotalDays < 3)
                    {
                        string a = "DEBUG バージョン 起動時間：残り " + (int)tsp.TotalHours + "時間";
                        MessageBox.Show(a);
                    }
                }

                #endregion
            }
            catch (Exception)
            {
                System.Environment.Exit(0);
            }


        }
	}
}

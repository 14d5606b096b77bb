using System;
using System.Threading;
namespace Pinger.Items.URL
{
    /// <summary>
    /// 定期処理スレッド
    /// </summary>
    public class UrlThread
    {
        private Thread thd;
        /// <summary>
        /// スレッド停止
        /// </summary>
        public bool ThdStop { get; set; }

        public event EventHandler TickEvent;

        /// <summary>
        /// スレッド開始
        /// </summary>
        public void Start()
        {
            try
            {
                this.ThdStop = false;
                thd = new Thread(this.Tick);
                // As a background thread it does not keep the process alive at exit.
                thd.IsBackground = true;
                thd.Start();
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// スレッド停止
        /// </summary>
        public void Stop()
        {
            try
            {
                // The loop checks this only after the next sleep and tick, so one more TickEvent
                // may fire after Stop.
                this.ThdStop = true;

            }
            catch (Exception)
            {

            }
        }

        //スレッド処理
        public void Tick()
        {
            // A thread that Start has since replaced ends too, so a Stop and Start within one
            // sleep leave a single thread running. The check runs after a handler that throws too.
            while (!this.ThdStop && thd == Thread.CurrentThread)
            {
                try
                {
                    //1秒置きに
                    Thread.Sleep(1000);
                    //イベント発行
                    if (TickEvent != null)
                    {
                        // Handlers run on this worker thread, not the UI thread. Their exceptions
                        // are swallowed and the loop continues.
                        TickEvent(this, new EventArgs());
                    }
                }
                catch (ThreadAbortException)
                {
                    break;
                }
                catch (Exception)
                {
                    // The thread ends only through ThdStop, its replacement or a ThreadAbortException.
                }
            }
        }
    }
}

/*
 * Runs registered callbacks on a DispatcherTimer that fires about every 16 ms. Each callback has a
 * due time and an interval in milliseconds. On each tick, every callback whose due time has passed
 * runs and is rescheduled from the current time. Rgst and Remove add or drop callbacks by delegate
 * identity; Start must run before Stop.
 */
using System;
using System.Collections.Generic;
using System.Windows.Threading;
using System.Windows;

namespace Pinger.Items.Util
{
    public class Timer
    {
        public void Start()
        {
            // A DispatcherTimer raises Tick on the dispatcher of the thread that calls Start, so
            // callbacks run on that thread.
            this.dispatcherTimer = new DispatcherTimer(DispatcherPriority.Normal);
            // 16 ms between checks.
            this.dispatcherTimer.Interval = new TimeSpan(16 * TimeSpan.TicksPerMillisecond);
            this.dispatcherTimer.Tick += new EventHandler(dispatcherTimer_Tick);
            this.dispatcherTimer.Start();
        }
        /// <summary>
        /// タイマーストップ
        /// </summary>
        public void Stop()
        {
            this.dispatcherTimer.Stop();
        }
        private DispatcherTimer dispatcherTimer;

        private void dispatcherTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                foreach (var entry in this.funclist)
                {
                    // Compares strictly, so a callback becomes due on the first tick after its
                    // time.
                    if (entry.Value.time < DateTime.Now)
                    {
                        // A callback that throws is logged and, like any other, waits for its
                        // next due time; the callbacks after it still run.
                        try
                        {
                            entry.Key();
                        }
                        catch (Exception err)
                        {
                            APP.Proc.obj.errlog.WriteErrorLog(err.Message);
                        }
                        // Rescheduling counts from now, not from the old due time. A 1000 ms
                        // callback whose tick arrives 10 ms late next runs about 1010 ms after its
                        // previous due time.
                        entry.Value.time = DateTime.Now.AddMilliseconds(entry.Value.interval);
                    }
                }
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
        /// <summary>
        /// A class, so changing time inside the loop does not modify the dictionary being
        /// enumerated.
        /// </summary>
        public class Detail
        {
            /// <summary>
            /// Set at registration, so a new callback runs on the first tick after Rgst.
            /// </summary>
            public DateTime time = DateTime.Now;
            public long interval;
        }
        private Dictionary<Callbackfunc, Detail> funclist = new Dictionary<Callbackfunc, Detail>();

        //登録する関数の型を宣言
        public delegate void Callbackfunc();
        /// <summary>
        /// The interval defaults to 0, which makes the callback run on every tick.
        /// </summary>
        public void Rgst(Callbackfunc func,Int32 _interval = 0)
        {
            try
            {
                // Adding a callback that is already registered throws; the error is logged and the
                // first interval is kept.
                this.funclist.Add(func, new Detail { interval = _interval });
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
        public void Remove(Callbackfunc func)
        {
            try
            {
                // Removing a callback that isn't registered does nothing.
                this.funclist.Remove(func);
            }
            catch (Exception err)
            {
                APP.Proc.obj.errlog.WriteErrorLog(err.Message);
            }
        }
    }
}

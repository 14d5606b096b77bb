/*
 * Tests that UrlThread survives a quick Stop and Start. After a 2.5 s settling wait, a 3 s window
 * must hold 2 to 4 ticks, all from one managed thread id.
 */
using System.Collections.Generic;
using System.Threading;
using Pinger.Items.URL;
using Xunit;

namespace Pinger.Tests
{
    public class UrlThreadTests
    {
        [Fact]
        public void StopThenStartWithinASecondLeavesOneThreadTicking()
        {
            UrlThread urlthd = new UrlThread();
            List<int> ticks = new List<int>();
            urlthd.TickEvent += (s, e) => { lock (ticks) ticks.Add(Thread.CurrentThread.ManagedThreadId); };
            urlthd.Start();
            Thread.Sleep(300);
            urlthd.Stop();
            urlthd.Start();
            // The old thread may tick once more after Stop; after that only one thread ticks.
            Thread.Sleep(2500);
            lock (ticks) ticks.Clear();
            Thread.Sleep(3000);
            urlthd.Stop();
            lock (ticks)
            {
                Assert.InRange(ticks.Count, 2, 4);
                // One distinct thread id means the thread from before the restart has stopped
                // ticking.
                Assert.Single(new HashSet<int>(ticks));
            }
        }
    }
}

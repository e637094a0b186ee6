/*
 * Checks that a BatchNotifier enabled for one process ID calls its handler once on enabling and
 * once for each RaiseBatchAvailableEvent for that ID, even when a separate notifier instance
 * raises it. It should ignore other IDs and go quiet after disabling. With a nonzero wait interval
 * it should also call the handler with no signals at all. The handler runs off the test thread, so
 * counts use Interlocked and waits use an AutoResetEvent with timeouts.
 */
using System.Threading;
using Galtarix.AscentCapture.BatchNotification;
using Xunit;

namespace Galtarix.Tests.BatchNotification
{
    /// <summary>014's batch notifier, as 032's export module waits with it for batches.</summary>
    public class BatchNotifierTests
    {
        [Fact]
        public void AModuleIsToldAtOnceAndThenAtEachSignalForItsProcessUntilDisabled()
        {
            int nCount = 0;
            AutoResetEvent oNotified = new AutoResetEvent(false);
            BatchNotifier oNotifier = new BatchNotifier();
            oNotifier.BatchAvailableEventHandler += () => { Interlocked.Increment(ref nCount); oNotified.Set(); };
            // A wait interval of 0 means no polling, so only the initial notification and matching
            // signals should call the handler.
            oNotifier.EnableBatchNotificationEvents(7001, 0);
            Assert.True(oNotified.WaitOne(5000));

            new BatchNotifier().RaiseBatchAvailableEvent(7002);
            // A 300 ms wait without a signal is taken as proof that the event for process 7002 did
            // not reach the notifier for 7001.
            Assert.False(oNotified.WaitOne(300));
            new BatchNotifier().RaiseBatchAvailableEvent(7001);
            Assert.True(oNotified.WaitOne(5000));

            oNotifier.DisableBatchNotificationEvents();
            new BatchNotifier().RaiseBatchAvailableEvent(7001);
            Assert.False(oNotified.WaitOne(300));
            // The two calls are the initial one and the matching signal. The signals for 7002 and
            // after disabling added nothing.
            Assert.Equal(2, nCount);
        }

        [Fact]
        public void WithAWaitIntervalItPollsWithoutSignals()
        {
            int nCount = 0;
            BatchNotifier oNotifier = new BatchNotifier();
            oNotifier.BatchAvailableEventHandler += () => Interlocked.Increment(ref nCount);
            oNotifier.EnableBatchNotificationEvents(7003, 1);
            Thread.Sleep(2500);
            oNotifier.DisableBatchNotificationEvents();
            // With an interval of 1 and 2.5 s of sleep, the immediate first call plus polling
            // should give about three calls. The range allows for timing jitter.
            Assert.InRange(nCount, 2, 4);
        }
    }
}

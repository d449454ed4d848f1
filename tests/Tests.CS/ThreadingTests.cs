/*
 * Tests timed reader locks on ReadWriteLockable while a background thread holds the writer lock.
 * One reader waits too briefly, and the other waits long enough for a timer to release the writer.
 */
using System;
using System.Threading;
using Common.Threading;
using Xunit;

namespace Tests.CS
{
    public class ThreadingTests
    {
        // Another thread holds the writer lock until released; returns the release.
        private static Action HoldWriterLock(ReadWriteLockable<int> v, int newValue)
        {
            var held = new ManualResetEventSlim();
            var release = new ManualResetEventSlim();
            var t = new Thread(() => { v.AcquireWriterLock(); v.Value = newValue; held.Set(); release.Wait(); v.ReleaseWriterLock(); });
            t.IsBackground = true;
            t.Start();
            // Waiting on held makes sure the writer lock is taken and the value is set to newValue
            // before the caller tries to read.
            held.Wait();
            return () => { release.Set(); t.Join(); };
        }

        [Fact]
        public void TimedReaderLockThatTimesOutThrowsInsteadOfGoingOnUnlocked()
        {
            var v = new ReadWriteLockable<int>(1);
            Action release = HoldWriterLock(v, 2);
            Assert.Throws<TimeoutException>(() => v.AcquireReaderLock(50));
            release();
        }

        [Fact]
        public void ReaderLockWithAWaitOfSecondsWaitsForTheWriter()
        {
            var v = new ReadWriteLockable<int>(1);
            Action release = HoldWriterLock(v, 2);
            // The timer calls release after 200 ms, well inside the 10-second wait, so the reader
            // gets the lock and sees the writer's value of 2.
            using (new Timer(_ => release(), null, 200, Timeout.Infinite))
            {
                v.AcquireReaderLock(TimeSpan.FromSeconds(10));
                Assert.Equal(2, v.Value);
                v.ExitReadLock();
            }
        }
    }
}

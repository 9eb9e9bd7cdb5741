// Stand-in for Silverlight's Dispatcher and DispatcherTimer. Plain: the dispatcher queues what it is
// given and runs it, in order, when the host pumps it (SilverlightRuntime.DoEvents); a timer queues its
// Tick on the dispatcher at its interval.
using System;
using System.Collections.Generic;
using System.Threading;

namespace System.Windows.Threading
{
    public class Dispatcher
    {
        private static readonly Dispatcher main = new Dispatcher();
        internal static Dispatcher Main { get { return main; } }

        private readonly Queue<Action> queue = new Queue<Action>();
        private Thread thread;

        public bool CheckAccess() { return thread == null || thread == Thread.CurrentThread; }

        public void BeginInvoke(Action a)
        {
            lock (queue) { queue.Enqueue(a); Monitor.PulseAll(queue); }
        }

        /// <summary>
        /// Runs what is queued, and what that queues, until the queue has stayed empty for the given idle
        /// time, the condition holds or the time limit has passed; answers whether the condition holds.
        /// </summary>
        internal bool Run(TimeSpan idle, TimeSpan limit, Func<bool> until)
        {
            thread = Thread.CurrentThread;
            DateTime end = DateTime.UtcNow + limit;
            DateTime idleSince = DateTime.UtcNow;
            while (true)
            {
                if (until()) return true;
                if (DateTime.UtcNow >= end) return false;
                Action next = null;
                lock (queue)
                {
                    // Short waits, so that a condition that another thread fulfils is seen soon.
                    if (queue.Count == 0) Monitor.Wait(queue, TimeSpan.FromMilliseconds(10));
                    if (queue.Count > 0) next = queue.Dequeue();
                }
                if (next == null)
                {
                    if (DateTime.UtcNow - idleSince >= idle) return until();
                    continue;
                }
                idleSince = DateTime.UtcNow;
                try { next(); }
                catch (Exception e)
                {
                    if (Application.Current == null || !Application.Current.OnUnhandledException(e)) throw;
                }
            }
        }
    }

    public class DispatcherTimer
    {
        private Timer timer;

        public TimeSpan Interval { get; set; }
        public bool IsEnabled { get { return timer != null; } }
        public event EventHandler Tick;

        public void Start()
        {
            Stop();
            long ms = Math.Max(1, (long)Interval.TotalMilliseconds);
            timer = new Timer(o => Dispatcher.Main.BeginInvoke(() => { if (IsEnabled && Tick != null) Tick(this, EventArgs.Empty); }), null, ms, ms);
        }

        public void Stop()
        {
            if (timer != null) { timer.Dispose(); timer = null; }
        }
    }
}

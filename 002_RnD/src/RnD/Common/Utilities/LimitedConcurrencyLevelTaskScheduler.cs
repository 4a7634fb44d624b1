/*
 * Schedules tasks onto thread-pool threads while keeping no more than a fixed number of worker
 * loops alive. QueueTask appends to a locked linked list and starts a worker only while fewer than
 * the limit exist; each worker takes tasks from the front until the list is empty, then retires.
 * Inline execution is allowed only on a thread that is already a worker. A small serializable
 * key/value class with public fields sits alongside.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace RnD.Common.Utilities
{
    [Serializable]
    public class CustomKeyValuePair<K, V>
    {
        public K Key;
        public V Value;

        public CustomKeyValuePair()
        {
        }

        public CustomKeyValuePair(K aKey, V aValue)
        {
            Key = aKey;
            Value = aValue;
        }
    }

    public class LimitedConcurrencyLevelTaskScheduler : TaskScheduler
    {
        /// <summary>
        /// Per-thread flag set only inside a worker loop, letting TryExecuteTaskInline refuse every
        /// other thread.
        /// </summary>
        [ThreadStatic]
        private static bool sCurrentThreadIsProcessingItems;
        private readonly int mMaxDegreeOfParallelism;
        private readonly LinkedList<Task> mTasks = new LinkedList<Task>();
        /// <summary>
        /// Counts workers started and not yet retired; it is read and changed only under the mTasks
        /// lock.
        /// </summary>
        private int mDelegatesQueuedOrRunning;

        public LimitedConcurrencyLevelTaskScheduler(int aMaxDegreeOfParallelism)
        {
            if (aMaxDegreeOfParallelism < 1)
            {
                throw new ArgumentOutOfRangeException("aMaxDegreeOfParallelism");
            }
            mMaxDegreeOfParallelism = aMaxDegreeOfParallelism;
        }
        protected override void QueueTask(Task aTask)
        {
            lock (mTasks)
            {
                mTasks.AddLast(aTask);
                // At the limit the task just waits in the list, for example a third task with
                // limit 2 and two workers running.
                if (mDelegatesQueuedOrRunning >= mMaxDegreeOfParallelism) 
                    return;

                ++mDelegatesQueuedOrRunning;
                NotifyThreadPoolOfPendingWork();
            }
        }

        private void NotifyThreadPoolOfPendingWork()
        {
            ThreadPool.UnsafeQueueUserWorkItem(_ =>
            {
                sCurrentThreadIsProcessingItems = true;
                try
                {
                    while (true)
                    {
                        Task vItem;
                        lock (mTasks)
                        {
                            if (mTasks.Count == 0)
                            {
                                // Retiring under the same lock that QueueTask uses means a task
                                // added at the same moment either gets taken here or makes
                                // QueueTask start a new worker.
                                --mDelegatesQueuedOrRunning;
                                break;
                            }
                            vItem = mTasks.First.Value;
                            mTasks.RemoveFirst();
                        }
                        TryExecuteTask(vItem);
                    }
                }
                finally { sCurrentThreadIsProcessingItems = false; }
            }, null);
        }

        protected override bool TryExecuteTaskInline(Task aTask, bool aTaskWasPreviouslyQueued)
        {
            if (!sCurrentThreadIsProcessingItems)
                return false;
            // Removing it from the list keeps a worker from picking it up again later.
            if (aTaskWasPreviouslyQueued)
                TryDequeue(aTask);
            return TryExecuteTask(aTask);
        }

        protected override bool TryDequeue(Task aTask)
        {
            lock (mTasks)
                return mTasks.Remove(aTask);
        }

        public override int MaximumConcurrencyLevel
        {
            get { return mMaxDegreeOfParallelism; }
        }
        
        protected override IEnumerable<Task> GetScheduledTasks()
        {
            var vLockTaken = false;
            try
            {
                Monitor.TryEnter(mTasks, ref vLockTaken);
                if (vLockTaken)
                    return mTasks.ToArray();
                // The lock is tried without waiting; if it is held, NotSupportedException is
                // thrown instead of a snapshot.
                throw new NotSupportedException();
            }
            finally
            {
                if (vLockTaken)
                    Monitor.Exit(mTasks);    
            }
        }
    }
}

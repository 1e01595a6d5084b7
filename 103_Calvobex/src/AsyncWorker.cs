/*
 * Runs one delegate at a time on the default task scheduler and lets callers cancel it and wait
 * for it with a timeout. StartTask and StartTaskWithState each make a new CancellationTokenSource
 * and dispose the previous source and task before starting. CancelAndWait signals that source,
 * then polls Status until the task leaves the Running state or Timeout passes. Release disposes
 * both objects, and after that Status reports Canceled.
 */
#nullable disable


using System;

using System.Diagnostics;

using System.Threading;

using System.Threading.Tasks;


internal class AsyncWorker
{
    /// <summary>
    /// Limit in milliseconds on how long CancelAndWait polls. The setter puts no bounds on Timeout.
    /// </summary>
    internal const int DefaultTimeout = 3000; // ms

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int _NumberOfMillisecondsTimeout;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Task _InternalTask;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CancellationTokenSource _InternalTokenSource;

    internal int Timeout { get => _NumberOfMillisecondsTimeout; set => _NumberOfMillisecondsTimeout = value; }

    internal Task WorkTask { get => _InternalTask; private set => _InternalTask = value; }

    internal CancellationTokenSource CancellationSource { get => _InternalTokenSource; private set => _InternalTokenSource = value; }

    internal TaskStatus Status
    {
        get
        {
            // With no task, Canceled is reported, so the polling loop in CancelAndWait also ends
            // after Release.
            if ((null != WorkTask)) return WorkTask.Status;
            else return TaskStatus.Canceled;
        }
    }


    internal AsyncWorker()
    {
        WorkTask = null;
        CancellationSource = null;
        Timeout = DefaultTimeout;
    }

    internal bool StartTask(Action action, TaskCreationOptions taskCreationOption)
    {
        // Only a task in the Running state blocks a restart. A task that is still waiting to run
        // does not, and disposing a task that has not completed throws, which the catch turns into
        // false.
        if (((null == action) || ((null != this.WorkTask) && (this.WorkTask.Status == TaskStatus.Running))))
            return false;

        try
        {
            if ((null != CancellationSource))
            {
                CancellationSource.Dispose();
                CancellationSource = null;
            }

            CancellationSource = new CancellationTokenSource();
            if ((null != WorkTask))
            {
                WorkTask.Dispose();
                WorkTask = null;
            }

            // The token only stops the task from starting if it is cancelled first. A running
            // action sees cancellation only if it captured this source's token.
            WorkTask = Task.Factory.StartNew(action, CancellationSource.Token, taskCreationOption, TaskScheduler.Default);

            return true;
        }
        catch
        {
            return false;
        }
    }


    internal bool StartTaskWithState(Action<object> action, object state, TaskCreationOptions taskCreationOption)
    {
        if (((null == action) || ((null != this.WorkTask) && (this.WorkTask.Status == TaskStatus.Running))))
            return false;

        try
        {
            if ((null != CancellationSource))
            {
                CancellationSource.Dispose();
                CancellationSource = null;
            }

            CancellationSource = new CancellationTokenSource();
            if ((null != WorkTask))
            {
                WorkTask.Dispose();
                WorkTask = null;
            }

            WorkTask = Task.Factory.StartNew(action, state, CancellationSource.Token, taskCreationOption, TaskScheduler.Default);

            return true;
        }
        catch
        {
            return false;
        }
    }


    internal bool CancelAndWait()
    {
        // Returns false unless a task is currently Running, so a task that has already finished
        // gives false, not true.
        if (((null == this.WorkTask) || (this.WorkTask.Status != TaskStatus.Running)))
            return false;

        if ((null == this.CancellationSource))
            return false;

        bool _Result = false;

        try
        {
            this.CancellationSource.Cancel();
            DateTime _CancelTimeOutStart = DateTime.Now;
            _Result = true;
            bool _IsTimeOut = false;
            TimeSpan _TimeSpan;
            DateTime _CancelTimeCurrent;
            
            // Leaves the loop as soon as the task is completed, faulted or cancelled. With Timeout
            // 3000, a task still Running after more than 3000 ms of 1 ms sleeps makes the result
            // false.
            while (this.Status == TaskStatus.Running)
            {
                Thread.Sleep(1);
                _CancelTimeCurrent = DateTime.Now;

                _TimeSpan = _CancelTimeCurrent - _CancelTimeOutStart;

                _IsTimeOut = _TimeSpan.TotalMilliseconds > Timeout;

                if (_IsTimeOut)
                {
                    _Result = false;
                    break;
                }
            }
        }
        catch
        {
            _Result = false;
        }

        return _Result;
    }


    internal void Release()
    {
        try
        {
            // Any exception from disposing is swallowed, so Release never throws.
            if ((null != WorkTask))
            {
                WorkTask.Dispose();
                WorkTask = null;
            }

            if ((null != CancellationSource))
            {
                CancellationSource.Dispose();
                CancellationSource = null;
            }

        }
        catch { }
    }
} 

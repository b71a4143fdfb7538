/*
 * Puts time limits on awaited tasks. Every timeout helper sends its task to a private
 * WithTimeoutRestartable, which races it against a completion source that a timed
 * CancellationTokenSource fires. The helper then either awaits the original task, so its result or
 * fault comes through, or takes the timeout path. The int and int? overloads only convert to
 * TimeSpan. WithTimeout turns its exception factory into a throwing timeout action. ObserveFaults
 * separately drains a task array in completion order.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

internal static class TaskTimeouts
{
    /// <summary>
    /// Used whenever a caller passes a null factory; the elapsed TimeSpan is ignored and a plain
    /// TimeoutException results.
    /// </summary>
    private static readonly Func<TimeSpan, Exception> _defaultExceptionFactory = _ => new TimeoutException();
    /// <summary>
    /// Mutable static shared by every caller, read only when the int? overload receives null; a
    /// value of zero or less ends up meaning no limit at all.
    /// </summary>
    public static int DefaultTimeout { get; set; } = 1000;
    public static Task WithTimeout(this Task task, int? millisecondsTimeout, Func<TimeSpan,Exception> exceptionFactory, CancellationToken cancellationToken)
    {
        // For example, null with the default 1000 becomes a one-second TimeSpan.
        return WithTimeout(task, TimeSpan.FromMilliseconds(millisecondsTimeout ?? DefaultTimeout), exceptionFactory, cancellationToken);
    }
    public static Task WithTimeout(this Task task, TimeSpan timeout, Func<TimeSpan, Exception> exceptionFactory, CancellationToken cancellationToken)
    {
        // Invoking the lambda throws synchronously, so awaiting timeoutAction() raises the
        // factory's exception, but cancellation skips the action and the returned task then
        // completes without error.
        return WithTimeoutAction(task, () => throw (exceptionFactory ?? _defaultExceptionFactory)(timeout), timeout, cancellationToken);
    }

    /// <summary>
    /// Creates a new task that will complete after the specified millisecondsTimeout milliseconds, avoids leaking timers that continue until timeout,
    /// even after the given task has completed.
    /// </summary>
    /// <param name="timeoutAction">If the returned task times out, this action will be invoked and awaited.</param>
    /// <param name="cancellationToken">If this token is canceled, the timeoutAction is never invoked.</param>
    public static Task WithTimeoutAction(this Task task, Func<Task> timeoutAction, int millisecondsTimeout,  CancellationToken cancellationToken)
    {
        return WithTimeoutAction(task, timeoutAction,TimeSpan.FromMilliseconds(millisecondsTimeout), cancellationToken);
    }
    /// <summary>
    /// Creates a new task that will complete after the specified timeout, avoids leaking timers that continue until timeout,
    /// even after the given task has completed.
    /// </summary>
    /// <param name="timeoutAction">If the returned task times out, this action will be invoked and awaited.</param>
    /// <param name="cancellationToken">If this token is canceled, the timeoutAction is never invoked.</param>
    public static async Task WithTimeoutAction(this Task task, Func<Task> timeoutAction, TimeSpan timeout, CancellationToken cancellationToken)
    {
        if (task == null) throw new ArgumentNullException(nameof(task));
        if (timeoutAction == null) throw new ArgumentNullException(nameof(timeoutAction));

        // Caller cancellation also yields true here, because the linked token source fires the
        // same completion source.
        var timedOut = await WithTimeoutRestartable(task, timeout, cancellationToken).ConfigureAwait(false);
        if (timedOut)
        {
            // Separates a real timeout from cancellation; on either path the original task is
            // never awaited.
            if (!cancellationToken.IsCancellationRequested)
            {
                await timeoutAction().ConfigureAwait(false);
            }
        }
        else
        {
            // The task has already finished, so awaiting it only rethrows its exception or
            // cancellation.
            await task.ConfigureAwait(false);
        }
    }
    

    /// <summary>
    /// Creates a new task that will complete after the specified millisecondsTimeout milliseconds, avoids leaking timers that continue until timeout,
    /// even after the given task has completed. 
    /// </summary> 
    public static async Task<T> WithTimeoutAction<T>(this Task<T> task, Action timeoutAction, TimeSpan timeout)
    {
        if (task == null) throw new ArgumentNullException(nameof(task));
        if (timeoutAction == null) throw new ArgumentNullException(nameof(timeoutAction));

        var timedOut = await WithTimeoutRestartable(task, timeout).ConfigureAwait(false);

        if (timedOut)
        {
            // The action runs synchronously, and default(T), such as null or 0, is returned, which
            // callers cannot tell from a genuine default result.
            timeoutAction();
            return default;
        }
        return await task.ConfigureAwait(false);
    }
    /// <summary>
    /// Creates a new task that will complete after the specified millisecondsTimeout milliseconds, avoids leaking timers that continue until timeout,
    /// even after the given task has completed. 
    /// </summary>
    public static async Task<T> WithTimeout<T>(this Task<T> task, TimeSpan timeout, Func<TimeSpan, Exception> exceptionFactory)
    {
        if (task == null) throw new ArgumentNullException(nameof(task));

        var timedOut = await WithTimeoutRestartable(task, timeout).ConfigureAwait(false);

        if (timedOut)
        {
            // The original task is left running and unobserved.
            throw (exceptionFactory ?? _defaultExceptionFactory)(timeout);
        }
        return await task.ConfigureAwait(false);
    }


    /// <summary>
    /// Waits for the tasks to complete one at a time; as soon as a completed task is found to be faulted or canceled, its exception is rethrown.
    /// </summary>
    public static async Task ObserveFaults(this Task[] tasks)
    {
        if (tasks == null) throw new ArgumentNullException(nameof(tasks));
        // The set drops duplicate references so each task is inspected once; an empty array
        // completes at once.
        var remaining = new HashSet<Task>(tasks);
        while (remaining.Count > 0)
        {
            // WhenAny itself never throws for a faulted task; it hands back whichever finished
            // first.
            var t = (await Task.WhenAny(remaining).ConfigureAwait(false))!;
            remaining.Remove(t);
            if (t.IsFaulted || t.IsCanceled)
            {
                // Rethrows that task's first inner exception or a TaskCanceledException, ending
                // the loop before the remaining tasks are checked.
                await t.ConfigureAwait(false);
            }
        }
    }

    /// <returns>True if timed out, false if task completed</returns>
    private static async Task<bool> WithTimeoutRestartable(Task task, TimeSpan timeout)
    {
        // A zero or negative timeout means no limit, so the result is decided by the task alone.
        if (timeout <= TimeSpan.Zero)
        {
            //Sentinel for infinite wait
            await task.ConfigureAwait(false);
            return false;
        }
        
        // Asynchronous continuations keep TrySetResult from running the awaiting code inline on
        // the timer callback thread.
        var tcs = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
        using var cts = new CancellationTokenSource(timeout);
        // tcs goes in as state instead of a closure; TrySetResult tolerates a second firing.
        using var registration = cts.Token.Register(state => ((TaskCompletionSource<bool>)state!).TrySetResult(true), tcs);

        var delayedToken = tcs.Task;

        // If the task has already finished when this is called, it is the one returned.
        var completed = await Task.WhenAny(task, delayedToken).ConfigureAwait(false);

        // True only when the timer's completion source won the race.
        var b = delayedToken == completed;
        return b;
    }

    /// <returns>True if timed out or cancelled, false if task completed</returns>
    private static async Task<bool> WithTimeoutRestartable(Task task, TimeSpan timeout, CancellationToken cancellationToken)
    {
        if (timeout <= TimeSpan.Zero)
        {
            //Sentinel for infinite wait
            await task.ConfigureAwait(false);
            return false;
        }

        var tcs = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
        // If the caller's token is already canceled, Register runs the callback immediately, so
        // the race is lost at once.
        using var cts = CancellationTokenSource.CreateLinkedTokenSource(new[] { cancellationToken });
        // The timer starts only here, after linking.
        cts.CancelAfter(timeout);
        using var registration = cts.Token.Register(state => ((TaskCompletionSource<bool>)state!).TrySetResult(true), tcs);

        var delayedToken = tcs.Task;
        var completed = await Task.WhenAny(task, delayedToken).ConfigureAwait(false);
        // Leaving the method disposes the registration and source, which stops the timer even when
        // the task finished early.
        return delayedToken == completed;
    }
}

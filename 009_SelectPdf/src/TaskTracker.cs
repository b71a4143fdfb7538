/*
 * Keeps a set of pending tasks so that they can all be resumed on the calling thread, or all be
 * failed with one exception.
 */
using System;
using System.Linq;

internal sealed class TaskTracker
{
    private readonly TaskCollection<TrackedTask> _waitTasks = new TaskCollection<TrackedTask>();

    private TaskCollection<TrackedTask> WaitTasks
    {
        get { return this._waitTasks; }
    }

    internal void AddTask(TrackedTask task)
    {
        this.WaitTasks.TryAdd(task);
    }

    internal void RemoveTask(TrackedTask task)
    {
        this.WaitTasks.Remove(task);
    }

    internal void ExecuteAll()
    {
        var enu = this.WaitTasks.GetEnumerator();
        while (enu.MoveNext())
        {
            var task = enu.Current;
            task.ContinueRunningOnCurrentThread();
        }
    }

    internal void FailAll(Exception exception)
    {
        // The loop ends only when the collection is empty, so it relies on StopProcessing taking
        // the task out, for example through RemoveTask; otherwise First returns the same task
        // again.
        while (!WaitTasks.IsEmpty)
        {
            TrackedTask task = WaitTasks.First();
            task.StopProcessing(exception);
        }
    }
}

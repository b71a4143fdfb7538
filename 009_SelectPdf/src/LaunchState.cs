/*
 * Moves a managed process into this state only when the state manager allows the change from the
 * given state, otherwise handing the call to the current state; the timed transition awaits
 * process exit and can fall back to the killing state.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

internal sealed class LaunchState : ProcessState
{
    public override Task TransitionAsync(ManagedProcess launcher, ProcessState fromState, TimeSpan timeout)
    {
        return this.StateManager.CanChangeState(launcher, fromState, this)
            ? this.TransitionAsync(launcher, timeout)
            : this.StateManager.CurrentState.TransitionAsync(launcher, timeout);
    }

    public override async Task TransitionAsync(ManagedProcess launcher, TimeSpan timeout)
    {
        var waitForExitTask = this.GetExitTask(launcher);
        await TaskTimeouts.WithTimeoutAction(
            waitForExitTask,
            async () =>
            {
                // Passes this state as the source so the killing state can check the change, then
                // still awaits the same exit task.
                await this.StateManager.Killing.TransitionAsync(launcher, this, timeout).ConfigureAwait(false);
                await waitForExitTask.ConfigureAwait(false);
            },
            timeout,
            CancellationToken.None).ConfigureAwait(false);
    }

    public override Task SuspendAsync(ManagedProcess launcher)
    {
        return this.StateManager.Killing.TransitionAsync(launcher, this);
    }
}

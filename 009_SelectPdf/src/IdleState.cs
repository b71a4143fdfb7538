/*
 * A process state whose transition, suspend and exit operations finish at once. Only Advance does
 * work: it retries a StateManager check until that check passes, then notifies the process.
 */
using System;
using System.Threading.Tasks;

internal sealed class IdleState : ProcessState
{
    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    public void Advance(ManagedProcess process, ProcessState state)
    {
        // When abhs fails, retry with the latest CurrentState. If that is already this state,
        // leave without calling the process.
        while (!StateManager.abhs(process, state, this))
        {
            state = StateManager.CurrentState;
            if (state == this)
            {
                return;
            }
        }

        process.__nade5637057f57f8abd4c39ab();
    }

    public override Task TransitionAsync(ManagedProcess process, TimeSpan timeout)
    {
        return Task.CompletedTask;
    }

    public override Task SuspendAsync(ManagedProcess process)
    {
        return Task.CompletedTask;
    }

    public override Task GetExitTask(ManagedProcess process)
    {
        return Task.CompletedTask;
    }
}

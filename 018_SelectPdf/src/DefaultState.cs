/*
 * Pause, Enter and Exit do nothing and return completed tasks; Transition moves a context into
 * this state.
 */
using System;
using System.Threading.Tasks;

#nullable enable

internal sealed class DefaultState :
    IState
{
    public void Transition(
        StateContext urlItem,
        IState state)
    {
        // ect is retried with the state last read from StateManager.CurrentState until it
        // succeeds; if this is already the current state, the method returns without calling the
        // context.
        while (!StateManager.ect(urlItem, state, this))
        {
            state = StateManager.CurrentState;
            if (state == this)
            {
                return;
            }
        }

        urlItem.__nab7fa877d377769f81bfca49();
    }

    public override Task Pause(StateContext urlItem, TimeSpan idleTime)
    {
        return Task.CompletedTask;
    }

    public override Task Enter(StateContext urlItem)
    {
        return Task.CompletedTask;
    }

    public override Task Exit(StateContext urlItem)
    {
        return Task.CompletedTask;
    }
}

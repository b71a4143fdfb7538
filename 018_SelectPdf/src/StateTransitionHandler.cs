/*
 * Supplies one state's replies to start, stop and reject requests on a shared StateContext. Each
 * reply hands the context to a StateManager state object and passes itself as the caller.
 */
using System;
using System.Threading.Tasks;

internal sealed class StateTransitionHandler : IState {
    public override System.Threading.Tasks.Task StartAsync(StateContext context) {
        var starting = StateManager.Starting;
        var current = context;
        var self = this;
        // Hands the context to the starting state with a zero delay and returns that call's task,
        // so the caller waits on it.
        var task = starting.Pause(current, self, System.TimeSpan.Zero);
        return task;
    }

    public override Task StartAsync(StateContext context, TimeSpan timeout) {
        var exited = StateManager.Exited;
        var current = context;
        var self = this;
        // Pause's result is not kept, so the completed task returned below does not wait for it.
        exited.Pause(current, self);
        var task = Task.CompletedTask;
        return task;
    }

    public override Task StopAsync(StateContext context) {
        var exited = StateManager.Exited;
        var current = context;
        var self = this;
        exited.Pause(current, self);
        var task = Task.CompletedTask;
        return task;
    }

    public override Task RejectAsync(StateContext context) {
        return Task.FromException(
            new System.InvalidOperationException(ResourceStrings.GetString(-1997726510))
        );
    }
}

/*
 * This is the state in which a managed process is launched; later requests are handed on to the
 * Exiting and Killing states. StartProcessAsync attaches event handlers, starts the process, and
 * moves it to Started. It then waits on the command's StartCompletionSource, which pipe mode
 * completes right away. A positive timeout arms a callback, and any failure during the wait moves
 * the process to Killing before the exception is rethrown. The finally block always disposes the
 * timer source and detaches the capture handlers.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using System.Runtime.ExceptionServices;

/// <summary>
/// Represents process <see cref="ProcessState"/> state.
/// </summary>
internal sealed partial class ShellCommandState : ProcessState {

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="stateMachine"></param>
    public ShellCommandState(StateRegistry stateMachine) : base(
            stateMachine) { }

    private string lineOutputExpression = StringResolver.Decode(-75650125);

    /// <summary>
    /// Gets/sets line output.
    /// </summary>
    public string LineOutputExpression {
        get {
            return this.lineOutputExpression;
        }
        set {
            lineOutputExpression = value;
        }
    }

    /// <inheritdoc/>
    public override Task TransitionAsync(
            ManagedProcess jobInfo, ProcessState source,
            TimeSpan delay) {
        // If abhs accepts the move from source into this state, the process is started; otherwise
        // the request goes to whatever state is current.
        if (this.StateManager.abhs(
                jobInfo, source, this)) {
            return this.StartProcessAsync(jobInfo);
        }
        else {
            return this.StateManager.CurrentState.
                TransitionAsync(jobInfo);
        }

    }

    /// <inheritdoc/>
    public override Task TransitionAsync(
            ManagedProcess jobInfo) {
        // Asking this state to transition again does not start anything; it returns the pending
        // start signal to await.
        return jobInfo.StartCompletionSource.Task;
    }

    /// <inheritdoc/>
    public override Task TransitionAsync(
            ManagedProcess jobInfo,
            TimeSpan delay) {
        return this.StateManager.Exiting.TransitionAsync(jobInfo,
                this, delay);
    }

    /// <inheritdoc/>
    public override Task SuspendAsync(
            ManagedProcess jobInfo) {
        return this.StateManager.Killing.TransitionAsync(jobInfo,
                this);
    }

    /// <inheritdoc/>
    public override void Terminate(
            ManagedProcess jobInfo)
    {
        // The start signal is failed before base cleanup, so anything awaiting it ends with
        // ObjectDisposedException. TrySetException does nothing if the signal has already
        // completed.
        jobInfo.StartCompletionSource.TrySetException(
                new ObjectDisposedException(
                    jobInfo.ToString()));

        base.Terminate(jobInfo);
    }

    /// <summary>
    /// Starts process execution operation and returns an <see cref="Task"/> 
    /// awaitable object.
    /// </summary>
    protected async Task StartProcessAsync(
            ManagedProcess a) {
        ProcessContext b = new ProcessContext {
            Owner = this,
            Command = a
        };
        ProcessCapture capture = new ProcessCapture {
            Context = b,
            output = new System.Text.StringBuilder()
        };

        bool pipe = capture.Context.Command.Options.Pipe;

        // Error lines are subscribed only when not piping. In pipe mode, the start signal is
        // instead completed right after launch.
        if (!pipe)
            capture.Context.Command.Process.ErrorDataReceived +=
                capture.tqb;

        capture.Context.Command.Process.Exited += capture.tqb;
        capture.Context.Command.Process.Exited += capture.Context.tpz;

        CancellationTokenSource ctrc = null;
        try
        {
            ProcessTimeoutState timeoutState = new ProcessTimeoutState {
                Capture = capture
            };
            try {
                b.Command.Process.Start();
            }
            catch (Exception x) {
                // A launch failure is wrapped in ekm with the original message appended, and no
                // state transition is attempted.
                throw new ekm(StringResolver.Decode(-75650158)
                        + x.Message, x);
            }
            await b.Owner.StateManager.Started.TransitionAsync(
                    b.Command, this).
                    ConfigureAwait(false);

            if (pipe)
                b.Command.StartCompletionSource.TrySetResult(string.Empty);
            else
                b.Command.Process.BeginErrorReadLine();


            // Wait completion Source
            timeoutState.timeout = b.Command.Options.Timeout;
            // A timeout of zero or less arms no timer. A value such as 5000 cancels the source
            // after 5000 ms, which runs tqo.
            if (timeoutState.timeout > 0) {
                ctrc = new CancellationTokenSource(timeoutState.timeout);
                ctrc.Token.Register(timeoutState.tqo);
            }
            try
            {
                await b.Command.StartCompletionSource.Task.ConfigureAwait(false);
                await b.Owner.StateManager.Started.TransitionAsync(
                    b.Command, this).ConfigureAwait(false);
            }
            catch (Exception)
            {
                // Any failure while waiting first moves the process to Killing, and the exception
                // is then rethrown unchanged.
                await b.Owner.StateManager.Killing.TransitionAsync(
                        b.Command, this).ConfigureAwait(false);

                throw;
            }
        }
        finally
        {
            // Detaching stops later events from reaching this capture. The context's tpz handler
            // is not removed and stays attached to Exited.
            ctrc?.Dispose();
            b.Command.Process.Exited -= capture.tqb;
            if (!pipe)
                b.Command.Process.ErrorDataReceived -= capture.tqb;
        }

    }


    private sealed partial class ProcessContext {

        public ShellCommandState Owner;
        public ManagedProcess Command;

    }
    private sealed partial class ProcessCapture {

        public StringBuilder output;
        public ProcessContext Context;

    }
    private sealed partial class ProcessTimeoutState {

        public int timeout;
        public ProcessCapture Capture;

    }
}

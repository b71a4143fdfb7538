/*
 * Process state for a launcher that is being torn down. The full transition kills the process if
 * it is still running. It then either deletes the temporary user-data folder in the background, or
 * fails the exit completion source with ObjectDisposedException. Every other request into this
 * state throws ObjectDisposedException, and Terminate does nothing.
 */
using System;
using System.Threading.Tasks;

internal sealed partial class LauncherCleanup : ProcessState
{
        private sealed partial class LauncherState
        {
                public ManagedProcess launcher;
        }

        public override Task TransitionAsync(ManagedProcess launcher, ProcessState stateFrom, TimeSpan timeout)
        {
                LauncherState state = new LauncherState
                {
                        launcher = launcher
                };
                // Coming from the exited state there is nothing left to stop or clean, so the call
                // returns at once.
                if (stateFrom == StateManager.Exited)
                {
                        return Task.CompletedTask;
                }
                ProcessState.KillIfRunning(state.launcher);
                TempDirectory tempUserDataDir = state.launcher.TempUserDataDir;
                if (tempUserDataDir != null)
                {
                        // The delete is not awaited, so the returned task completes before the
                        // folder is gone; CompleteExit runs afterwards on the default scheduler.
                        tempUserDataDir.DeleteAsync().ContinueWith<bool>(state.CompleteExit, TaskScheduler.Default);
                        return Task.CompletedTask;
                }
                state.launcher.ExitCompletionSource.TrySetException(new ObjectDisposedException(state.launcher.ToString()));
                return Task.CompletedTask;
        }

        public override Task TransitionAsync(ManagedProcess launcher)
        {
                ManagedProcess process = launcher;
                throw new ObjectDisposedException(process.ToString());
        }

        public override Task TransitionAsync(ManagedProcess launcher, TimeSpan timeout)
        {
                ManagedProcess process = launcher;
                throw new ObjectDisposedException(process.ToString());
        }

        public override Task SuspendAsync(ManagedProcess launcher)
        {
                ManagedProcess process = launcher;
                throw new ObjectDisposedException(process.ToString());
        }

        public override void Terminate(ManagedProcess launcher)
        {
        }
}

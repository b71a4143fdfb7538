/*
 * Stops a managed helper process as a state transition: it claims the shutdown state, ends the
 * process if it is still running, then awaits its exit. On Windows it first tries a separate
 * command for the process id, and falls back to Process.Kill when that command cannot be used or
 * reports failure.
 */
using System;
using System.Diagnostics;
using System.Threading.Tasks;

internal sealed class ProcessShutdown : ProcessState
{
	public override async Task TransitionAsync(ManagedProcess launcher, ProcessState fromState, TimeSpan timeout)
	{
		// If the state cannot move from fromState, the current state is suspended first and
		// shutdown still goes on.
		if (!this.StateManager.TrySetState(launcher, fromState, this))
		{
			await this.StateManager.CurrentState.SuspendAsync(launcher).ConfigureAwait(false);
		}
		try
		{
			if (!launcher.Process.HasExited)
			{
				ProcessShutdown.TerminateProcess(launcher.Process);
			}
		}
		catch (InvalidOperationException)
		{
			// HasExited throws here when no process is attached, so there is no exit to await.
			return;
		}
		await this.GetExitTask(launcher).ConfigureAwait(false);
	}

	private static void TerminateProcess(Process process)
	{
		int processId;
		try
		{
			processId = process.Id;
		}
		catch
		{
			ProcessShutdown.KillProcess(process);
			return;
		}
		bool terminated = false;
		if (Environment.OSVersion.Platform == PlatformID.Win32NT)
		{
			try
			{
				ProcessStartInfo processStartInfo = new ProcessStartInfo(StringResolver.Decode(-75650556), StringResolver.Decode(-75650537) + processId.ToString() + StringResolver.Decode(-75650525))
				{
					CreateNoWindow = true,
					UseShellExecute = false,
					RedirectStandardOutput = true,
					RedirectStandardError = true
				};
				using (Process process2 = Process.Start(processStartInfo))
				{
					if (process2 != null)
					{
						process2.WaitForExit(5000);
						// Success needs the command to exit within 5000 ms with code 0; a timeout
						// or any other code leaves terminated false.
						terminated = (process2.HasExited && process2.ExitCode == 0);
					}
				}
			}
			catch
			{
			}
		}
		if (!terminated)
		{
			ProcessShutdown.KillProcess(process);
		}
	}

	private static void KillProcess(Process process)
	{
		try
		{
			if (!process.HasExited)
			{
				process.Kill();
			}
		}
		catch
		{
			return;
		}
	}

	public override Task TransitionAsync(ManagedProcess launcher, TimeSpan timeout)
	{
		return this.GetExitTask(launcher);
	}

	public override Task SuspendAsync(ManagedProcess launcher)
	{
		return this.GetExitTask(launcher);
	}
}

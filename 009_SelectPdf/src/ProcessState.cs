/*
 * Base for the helper process's lifecycle states, which the StateRegistry holds and which are
 * compared by reference. By default every transition or suspend request returns a task faulted
 * with an InvalidOperationException naming the state, so each subclass accepts only the moves it
 * overrides.
 */
using System;
using System.Threading.Tasks;

internal abstract class ProcessState
{
	private StateRegistry stateRegistry;

	public StateRegistry StateManager
	{
		get
		{
			return stateRegistry;
		}
		set
		{
			stateRegistry = value;
		}
	}

	/// <summary>
	/// Only the registry's own Killing or Exiting instance counts here; a separate object of the
	/// same type does not.
	/// </summary>
	public bool IsExiting => this == StateManager.Killing || this == StateManager.Exiting;

	public bool IsExited => this == StateManager.Exited || this == StateManager.Disposed;

	public ProcessState(StateRegistry stateManager)
	{
		StateManager = stateManager;
	}

	public virtual Task TransitionAsync(ManagedProcess context, ProcessState type)
	{
		return TransitionAsync(context, type, TimeSpan.Zero);
	}

	public virtual Task TransitionAsync(ManagedProcess context, ProcessState type, TimeSpan delay)
	{
		return Task.FromException(CreateStateException(StringResolver.Decode(-75650200)));
	}

	public virtual Task TransitionAsync(ManagedProcess context)
	{
		return Task.FromException(CreateStateException(StringResolver.Decode(-75650184)));
	}

	public virtual Task TransitionAsync(ManagedProcess context, TimeSpan delay)
	{
		return Task.FromException(CreateStateException(StringResolver.Decode(-75650188)));
	}

	public virtual Task SuspendAsync(ManagedProcess context)
	{
		return Task.FromException(CreateStateException(StringResolver.Decode(-75650301)));
	}

	public virtual Task GetExitTask(ManagedProcess context)
	{
		return context.ExitCompletionSource.Task;
	}

	public virtual void Terminate(ManagedProcess context)
	{
		StateManager.Disposed.TransitionAsync(context, this, TimeSpan.Zero);
	}

	public override string ToString()
	{
		string name = GetType().Name;
		// Drops the last five characters of the type name, so a type named ExitedState prints as
		// Exited; a name shorter than five characters throws.
		return name.Substring(0, name.Length - 5);
	}

	internal virtual void OnExit(ManagedProcess context)
	{
	}

	protected static void KillIfRunning(ManagedProcess context)
	{
		try
		{
			// An InvalidOperationException from HasExited or Kill is swallowed, so a process that
			// has already gone does not fail the caller.
			if (!context.Process.HasExited)
			{
				context.Process.Kill();
			}
		}
		catch (InvalidOperationException)
		{
		}
	}

	private InvalidOperationException CreateStateException(string message)
	{
		return new InvalidOperationException(string.Format(StringResolver.Decode(-75650274), message, this));
	}
}

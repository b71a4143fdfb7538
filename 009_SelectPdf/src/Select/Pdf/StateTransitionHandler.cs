/*
 * Moves a managed process out of this state: a plain transition starts it, while a timed
 * transition or suspension marks it exited.
 */
using System;

namespace Select.Pdf {
	
	
		internal sealed class StateTransitionHandler : ProcessState {
		  public override System.Threading.Tasks.Task TransitionAsync(ManagedProcess process) {
			// Hands this state and a zero timeout to Starting.
			return StateManager.Starting . TransitionAsync ( process , this , System . TimeSpan . Zero ) ;
		}
	 	public override System.Threading.Tasks.Task TransitionAsync(ManagedProcess process,System.TimeSpan timeout) {
			StateManager.Exited . TransitionAsync ( process , this ) ;
			return System . Threading . Tasks . Task . CompletedTask ;
		}
	 	public override System.Threading.Tasks.Task SuspendAsync(ManagedProcess process) {
			StateManager.Exited . TransitionAsync ( process , this ) ;
			return System . Threading . Tasks . Task . CompletedTask ;
		}
	 	/// <summary>
	 	/// Fails through a faulted task rather than throwing, so callers see the error when they
	 	/// await it.
	 	/// </summary>
	 	public override System.Threading.Tasks.Task GetExitTask(ManagedProcess process) {
			return System . Threading . Tasks . Task . FromException ( new System . InvalidOperationException ( StringResolver.Decode(-75650448) ) ) ;
		}
	}
}

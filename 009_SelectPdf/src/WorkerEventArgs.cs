/*
 * Event arguments carrying one RealmHost, set in the constructor and replaceable through Worker.
 */
using System;

internal sealed class WorkerEventArgs : EventArgs
{
	private RealmHost worker;

	public WorkerEventArgs(RealmHost worker)
	{
		this.Worker = worker;
	}

	public RealmHost Worker
	{
		get
		{
			return this.worker;
		}
		set
		{
			this.worker = value;
		}
	}
}

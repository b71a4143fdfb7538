/*
 * Subclasses turn a screen point into a Touch through ResolveTouchAsync, and SubmitTouchAsync runs
 * that touch at once. The Touches list is a shared queue read from its front. DispatchTouchAsync
 * replays the first entry with new coordinates and leaves it queued. DrainTouchesAsync takes the
 * first entry off the queue and runs it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

#region body
internal abstract class TouchController : TouchHandlerBase
{
	public abstract Task<Touch> ResolveTouchAsync(decimal x, decimal y);

	readonly List<Touch> _touches = new List<Touch>();

	private int _idGenerator;

	protected TouchController()
	{
	}

	internal List<Touch> Touches => _touches;

	public async Task SubmitTouchAsync(decimal x, decimal y)
	{

		var b = await ResolveTouchAsync(x, y).ConfigureAwait(false);

		await b.ExecuteAsync().ConfigureAwait(false);

	}

	public async Task DispatchTouchAsync(decimal x, decimal y)
	{
		// An empty queue throws ParseException instead of doing nothing.
		if (Touches.Count == 0)
			throw new ParseException(StringResolver.Decode(-75637188));

		await Touches[0].ExecuteAsync(x, y).ConfigureAwait(false);
	}

	public async Task DrainTouchesAsync()
	{
		if (Touches.Count == 0)
			throw new ParseException(StringResolver.Decode(-75637188));

		var nc = Touches[0];

		// The entry is removed before it runs, so it stays off the queue even if ExecuteAsync
		// fails.
		Touches.RemoveAt(0);

		await nc.ExecuteAsync().ConfigureAwait(false);
	}

	internal int NextId()
	{
		// Post-increment means the first call returns 0, the next returns 1, and so on.
		return _idGenerator++;
	}

	internal void RemoveTouch(Touch nc)
	{
		Touches.Remove(nc);
	}
}
#endregion

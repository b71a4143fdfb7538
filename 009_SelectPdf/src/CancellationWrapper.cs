/*
 * Mutable holder for one CancellationToken, read and written through a single property without
 * checks.
 */
using System.Threading;

internal sealed class CancellationWrapper
{
	private CancellationToken cancellationToken;

	public CancellationToken CancellationToken
	{
		get
		{
			return cancellationToken;
		}
		set
		{
			cancellationToken = value;
		}
	}
}

/*
 * Creates Random instances, each seeded from one shared generator under a lock.
 */
using System;

internal sealed class RandomSource2
{
	private static Random seedSource = new Random();

	public static Random CreateSeededRandom()
	{
		Random gate = seedSource;
		lock (gate)
		{
			return new Random(seedSource.Next());
		}
	}
}

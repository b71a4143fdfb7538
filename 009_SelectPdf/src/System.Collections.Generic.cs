/*
 * Hands out one lazily created empty array per element type, shared by every caller.
 */
using System.Collections.Generic;


internal sealed class CachedArray<T0>
{
	private static T0[] cachedItems;
    
    public static IEnumerable<T0> Items()
    {
        if(CachedArray<T0>.cachedItems == null)
        {
            CachedArray<T0>.cachedItems = new T0[] {};
        }
        return CachedArray<T0>.cachedItems;
    }
	
}

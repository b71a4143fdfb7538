using System;
using System.Runtime.Caching;

namespace Mimerex.API.Utils
{
    public static class CacheUtil
    {
        /// <summary>The item cached under the key; when there is none, create makes it and it is kept for the given minutes.</summary>
        public static T GetOrCreateCachedItem<T>(string key, Func<T> create, int minutes)
        {
            if (MemoryCache.Default.Get(key) is T item) return item;
            item = create();
            MemoryCache.Default.Set(key, item, DateTimeOffset.Now.AddMinutes(minutes));
            return item;
        }
    }
}

/*
 * Lookup and copy helpers for Dictionary: read with a fallback, add on first access, and build
 * modified copies that leave the source unchanged.
 */
using System.Collections.Generic;

namespace SYTAREX.Extensions
{
	public static class DictionaryExtensions
	{
		public static V GetOrAdd<T, V>( this Dictionary<T, V> dict, T key, System.Func<T, V> getValue)
		{
			// The factory runs only when the key is absent, and its result is stored before being
			// returned.
			if (dict.ContainsKey(key))
			{ return dict[key]; }

			dict[key] = getValue(key);

			return dict[key];
		}

        public static R GetValueOrDefault<T, R>(this Dictionary<T, R> dict, T key)
        {
            // A null dictionary yields the default instead of throwing; a null key still throws
            // from ContainsKey.
            if ( dict == null || dict.ContainsKey(key) == false)
			{ return default(R); }
            return dict[key];
        }

        public static R GetValueOrDefault<T, R>(this Dictionary<T, R> dict, T key, R defaultValue)
        {
            if (dict == null || dict.ContainsKey(key) == false)
            { return defaultValue; }
            return dict[key];
        }

        public static Dictionary<TKey, TValue> WithKeyRemoved<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key)
		{
			Dictionary<TKey, TValue> newDictionary = new Dictionary<TKey, TValue>(dictionary);

			if (newDictionary.ContainsKey(key))
			{ newDictionary.Remove(key); }

			return newDictionary;
		}

        public static Dictionary<TKey, TValue> WithKVPair<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key, TValue value)
        {
            // Adds the pair, or overwrites an existing key, in the copy only.
            return new Dictionary<TKey, TValue>(dictionary)
                {
                    [key] = value
                };
        }
    }
}

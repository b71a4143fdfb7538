/*
 * Builds a name-to-key map from the public static AttributeKey fields declared on AttributeKey
 * itself, keyed by afpk().
 */
using System;
using System.Collections.Generic;
using System.Reflection;

internal static class StaticLookup
{
	internal static IDictionary<string, AttributeKey> BuildLookup()
	{
		Type keyType = typeof(AttributeKey);
		FieldInfo[] fields = keyType.GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.DeclaredOnly);
		IDictionary<string, AttributeKey> dictionary = new Dictionary<string, AttributeKey>(fields.Length);
		try
		{
			for (int i = 0; i < fields.Length; i++)
			{
				FieldInfo fieldInfo = fields[i];
				if (fieldInfo.FieldType.Equals(keyType))
				{
					AttributeKey key = (AttributeKey)fieldInfo.GetValue(null);
					// When two fields share an afpk() name, the field read last wins.
					dictionary[key.afpk()] = key;
				}
			}
		}
		catch
		{
			// Any failure yields null rather than a partial map.
			return null;
		}
		return dictionary;
	}
}

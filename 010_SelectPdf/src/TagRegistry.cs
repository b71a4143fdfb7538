/*
 * Exposes one static dictionary from AttributeKey to ICipherTransform, shared by every caller of
 * GetRegistry().
 */
using System.Collections.Generic;

internal sealed class TagRegistry {

	private static readonly IDictionary<AttributeKey, ICipherTransform> m_baseFilters;

	public static IDictionary<AttributeKey, ICipherTransform> GetRegistry() {
		return m_baseFilters;
	}
}

/*
 * Wraps a property dictionary and reads and writes two ObjectArray2 entries in it under fixed
 * keys. The getters use an 'as' cast, so a missing entry or one of another type gives null. Target
 * rejects null, while Resource passes any value on to SetEntry. Provide returns the same
 * dictionary instance that is held here.
 */
using System;

internal abstract class PropertyHolderBase : ISource
{
	private PropertyBag3 properties;

	/// <summary>
	/// Initializes a new instance of the PropertyHolderBase class.
	/// </summary>
	/// <param name="dictionary">The backing dictionary</param>
	internal PropertyHolderBase(PropertyBag3 dictionary)
	{
		properties = dictionary;
	}

	internal ObjectArray2 Target()
	{
		return properties.GetValue(StringResolver.Decode(-75502077)) as ObjectArray2;
	}
	internal void Target(ObjectArray2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75502077));
		}
		properties.SetEntry(StringResolver.Decode(-75502077), (PdfObject2)value);
	}

	internal ObjectArray2 Resource()
	{
		return properties.GetValue(StringResolver.Decode(-75501205)) as ObjectArray2;
	}
	internal void Resource(ObjectArray2 value)
	{
		properties.SetEntry(StringResolver.Decode(-75501205), (PdfObject2)value);
	}

	/// <summary>
	/// Gets the backing dictionary.
	/// </summary>
	internal PropertyBag3 Bag()
	{
		return properties;
	}

	PdfObject2 ISource.Provide()
	{
		return properties;
	}

}

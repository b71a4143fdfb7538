/// <summary>
/// Describes a field and keeps its settings in a property bag
/// </summary>
public sealed class FieldDescriptor : ISource
{
	#region Fields
	/// <summary>
	/// Each field mirrors an entry in _properties, and the setters update both, so the field and
	/// the bag agree as long as every change goes through a setter.
	/// </summary>
	private bool _isEnabled;
	private string _label;
	private int _position;
	private bsl _dataKind;
	/// <summary>
	/// Starts true to match the allow-null entry that SetDefaultValues writes for a new descriptor.
	/// </summary>
	private bool _allowNull = true;
	private PropertyBag3 _properties = new PropertyBag3();
	#endregion

	#region Constructors
	/// <summary>
	/// Creates a FieldDescriptor class
	/// </summary>
	public FieldDescriptor()
	{
		// Only a newly built descriptor gets these defaults; the bag-based constructor relies on
		// whatever entries the supplied bag already holds.
		SetDefaultValues();
	}

	/// <summary>
	/// Creates a FieldDescriptor class from an existing property bag
	/// </summary>
	/// <param name="properties"></param>
	internal FieldDescriptor(PropertyBag3 properties)
	{
		// The given bag is kept itself, so every setter writes into the caller's bag, including
		// the setters called below, which write each value back under the key it was read from.
		_properties = properties;

		if (_properties.ContainsKey2(StringResolver.Decode(-75685673)))
		{
			// Each entry is cast with as, so an entry of another type gives null and the method
			// call on it throws NullReferenceException.
			SetLabel((_properties.GetValue(StringResolver.Decode(-75685673)) as TextValue).acky());
		}

		if (_properties.ContainsKey2(StringResolver.Decode(-75685646)))
		{
			SetPosition((_properties.GetValue(StringResolver.Decode(-75685646)) as NumericValue).IntValue());
		}

		if (_properties.ContainsKey2(StringResolver.Decode(-75685825)))
		{
			SetAllowNull((_properties.GetValue(StringResolver.Decode(-75685825)) as AnnotationItem).IsHidden());
		}

		if (_properties.ContainsKey2(StringResolver.Decode(-75684984)))
		{
			SetIsEnabled((_properties.GetValue(StringResolver.Decode(-75684984)) as AnnotationItem).IsHidden());
		}

		if (_properties.ContainsKey2(StringResolver.Decode(-75527467)))
		{
			// The type name is tested in order and the first match returns; this is the
			// constructor's last step, so the early returns skip nothing else, and a name matching
			// none leaves the data kind at its default bsl value.
			string type = (_properties.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName();
			if (type.Equals(StringResolver.Decode(-75685778)))
			{
				SetDataKind(bsl.String);
				return;
			}

			if (type.Equals(StringResolver.Decode(-75527534)))
			{
				SetDataKind(bsl.Size);
				return;
			}

			if (type.Equals(StringResolver.Decode(-75685673)))
			{
				SetDataKind(bsl.Number);
				return;
			}

			if (type.Equals(StringResolver.Decode(-75684883)))
			{
				SetDataKind(bsl.Date);
			}
		}
	}
	#endregion

	#region Properties

	/// <summary>
	/// Gets if the field is enabled
	/// </summary>
	/// <returns></returns>
	public bool IsEnabled()
	{
		return _isEnabled;
	}

	/// <summary>
	/// Sets if the field is enabled
	/// </summary>
	/// <param name="value"></param>
	public void SetIsEnabled(bool value)
	{
		_isEnabled = value;
		_properties.SetBool(StringResolver.Decode(-75684984), _isEnabled);
	}

	/// <summary>
	/// Gets the label
	/// </summary>
	/// <returns></returns>
	public string Label()
	{
		return _label;
	}

	/// <summary>
	/// Sets the label
	/// </summary>
	/// <param name="value"></param>
	public void SetLabel(string value)
	{
		_label = value;
		_properties.SetEntry(StringResolver.Decode(-75685673), new TextValue(_label));
	}

	/// <summary>
	/// Gets the position
	/// </summary>
	/// <returns></returns>
	public int Position()
	{
		return _position;
	}

	/// <summary>
	/// Sets the position
	/// </summary>
	/// <param name="value"></param>
	public void SetPosition(int value)
	{
		_position = value;
		_properties.SetInt(StringResolver.Decode(-75685646), _position);
	}

	/// <summary>
	/// Gets the data kind
	/// </summary>
	/// <returns></returns>
	public bsl DataKind()
	{
		return _dataKind;
	}

	/// <summary>
	/// Sets the data kind
	/// </summary>
	/// <param name="value"></param>
	public void SetDataKind(bsl value)
	{
		// Only String, Date and Number write the type entry; for any other value, Size included,
		// the bag keeps whatever type entry it already had while DataKind returns the new value.
		_dataKind = value;

		if (_dataKind == bsl.String)
		{
			_properties.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75685778));
			return;
		}

		if (_dataKind == bsl.Date)
		{
			_properties.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75684883));
			return;
		}

		if (_dataKind == bsl.Number)
		{
			_properties.SetKeyText(StringResolver.Decode(-75527467), StringResolver.Decode(-75685673));
		}
	}

	/// <summary>
	/// Gets if null values are allowed
	/// </summary>
	/// <returns></returns>
	public bool AllowNull()
	{
		return _allowNull;
	}

	/// <summary>
	/// Sets if null values are allowed
	/// </summary>
	/// <param name="value"></param>
	public void SetAllowNull(bool value)
	{
		_allowNull = value;
		_properties.SetBool(StringResolver.Decode(-75685825), _allowNull);
	}
	#endregion

	#region Private Methods

	/// <summary>
	/// Writes a fixed name entry and the allow-null flag; _allowNull already starts true, so field
	/// and bag agree from the start.
	/// </summary>
	private void SetDefaultValues()
	{
		_properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75579509)));
		_properties.SetBool(StringResolver.Decode(-75685825), true);
	}
	#endregion

	/// <summary>
	/// Returns the live bag, so values set later through the setters are visible to whoever
	/// received it.
	/// </summary>
	PdfObject2 ISource.Provide()
	{
		return _properties;
	}
}

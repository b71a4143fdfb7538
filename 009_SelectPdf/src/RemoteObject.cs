/// <summary>
/// Mirrors a script object reported by the browser: its type and subtype, a text description, an
/// object id and a value.
/// </summary>
internal sealed class RemoteObject
{
	private string description;

	private RemoteObjectType type;

	private RemoteObjectSubtype subtype;

	private string objectId;

	private string value;

	public string Description
	{
		get
		{
			return description;
		}
		set
		{
			description = value;
		}
	}

	public RemoteObjectType Type
	{
		get
		{
			return type;
		}
		set
		{
			type = value;
		}
	}

	public RemoteObjectSubtype Subtype
	{
		get
		{
			return subtype;
		}
		set
		{
			subtype = value;
		}
	}

	public string ObjectId
	{
		get
		{
			return objectId;
		}
		set
		{
			objectId = value;
		}
	}

	/// <summary>
	/// Value goes through ContextIdConverter during JSON reading and writing instead of the default
	/// string handling.
	/// </summary>
	[System.Text.Json.Serialization.JsonConverter(typeof(ContextIdConverter))]
	public string Value
	{
		get
		{
			return this.value;
		}
		set
		{
			this.value = value;
		}
	}
}

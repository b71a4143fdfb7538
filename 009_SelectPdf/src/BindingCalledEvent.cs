/*
 * Carries a browser script-binding call: the execution context it came from, a message with type,
 * name, arguments and sequence number, and a raw payload string.
 */
using System.Text.Json;

internal sealed class BindingCalledEvent
{
	internal sealed class BindingMessage
	{
		private string type;

		private string name;

		/// <summary>
		/// Each argument stays an unparsed JsonElement, so callers decide how to convert it.
		/// </summary>
		private JsonElement[] args;

		private int seq;

		/// <summary>
		/// JsonElement is a struct, so an unset value is its default, whose ValueKind is Undefined,
		/// never null.
		/// </summary>
		private JsonElement jsonObject;

		private bool isTrivial;

		public string Type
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

		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		public JsonElement[] Args
		{
			get
			{
				return args;
			}
			set
			{
				args = value;
			}
		}

		public int Seq
		{
			get
			{
				return seq;
			}
			set
			{
				seq = value;
			}
		}

		public JsonElement JsonObject
		{
			get
			{
				return jsonObject;
			}
			set
			{
				jsonObject = value;
			}
		}

		public bool IsTrivial
		{
			get
			{
				return isTrivial;
			}
			set
			{
				isTrivial = value;
			}
		}
	}

	private string _payloadJson;

	private int executionContextId;

	private BindingMessage bindingPayload;

	public int ExecutionContextId
	{
		get
		{
			return executionContextId;
		}
		set
		{
			executionContextId = value;
		}
	}

	public BindingMessage BindingPayload
	{
		get
		{
			return bindingPayload;
		}
		set
		{
			bindingPayload = value;
		}
	}

	/// <summary>
	/// Read-only, so the raw JSON string can only be set inside this class.
	/// </summary>
	public string Payload => _payloadJson;
}

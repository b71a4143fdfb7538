/// <summary>
/// Carries the settings of one simulated keyboard event as plain settable properties. No property
/// validates its value or applies a default beyond the type's zero value.
/// </summary>
internal sealed class KeyInput
{
	private brb type;

	private int modifiers;

	private int windowsVirtualKeyCode;

	private string code;

	private string key;

	private string text;

	private string unmodifiedText;

	private bool autoRepeat;

	private int location;

	private bool isKeypad;

	private string[] commands;

	public brb Type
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

	public int Modifiers
	{
		get
		{
			return modifiers;
		}
		set
		{
			modifiers = value;
		}
	}

	public int WindowsVirtualKeyCode
	{
		get
		{
			return windowsVirtualKeyCode;
		}
		set
		{
			windowsVirtualKeyCode = value;
		}
	}

	public string Code
	{
		get
		{
			return code;
		}
		set
		{
			code = value;
		}
	}

	public string Key
	{
		get
		{
			return key;
		}
		set
		{
			key = value;
		}
	}

	public string Text
	{
		get
		{
			return text;
		}
		set
		{
			text = value;
		}
	}

	public string UnmodifiedText
	{
		get
		{
			return unmodifiedText;
		}
		set
		{
			unmodifiedText = value;
		}
	}

	public bool AutoRepeat
	{
		get
		{
			return autoRepeat;
		}
		set
		{
			autoRepeat = value;
		}
	}

	public int Location
	{
		get
		{
			return location;
		}
		set
		{
			location = value;
		}
	}

	public bool IsKeypad
	{
		get
		{
			return isKeypad;
		}
		set
		{
			isKeypad = value;
		}
	}

	/// <summary>
	/// The array is kept by reference, so later changes made by the caller show through.
	/// </summary>
	public string[] Commands
	{
		get
		{
			return commands;
		}
		set
		{
			commands = value;
		}
	}
}

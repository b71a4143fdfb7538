/// <summary>
/// Plain mutable record of four int version parts, a short flags value and an int size. Every field
/// is set once through its setter in the constructor, and the getters and setters do no checking or
/// conversion.
/// </summary>
internal sealed class StreamInfo
{
	private int major;

	private int minor;

	private int build;

	private int revision;

	private short flags;

	private int size;

	internal StreamInfo(int major, int minor, int build, int revision, short flags, int size)
	{
		SetMajor(major);
		SetMinor(minor);
		SetBuild(build);
		SetRevision(revision);
		SetFlags(flags);
		SetSize(size);
	}

	internal int GetMajor()
	{
		return major;
	}

	internal void SetMajor(int value)
	{
		major = value;
	}

	internal int GetMinor()
	{
		return minor;
	}

	internal void SetMinor(int value)
	{
		minor = value;
	}

	internal int GetBuild()
	{
		return build;
	}

	internal void SetBuild(int value)
	{
		build = value;
	}

	internal int GetRevision()
	{
		return revision;
	}

	internal void SetRevision(int value)
	{
		revision = value;
	}

	internal short GetFlags()
	{
		return flags;
	}

	internal void SetFlags(short value)
	{
		flags = value;
	}

	internal int GetSize()
	{
		return size;
	}

	internal void SetSize(int value)
	{
		size = value;
	}
}

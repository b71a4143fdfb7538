/// <summary>
/// Abstract byte reader over a buffer that subclasses supply through SetBuffer from Refill or
/// TryRefill. Reads consume bytes in order and ask for a refill whenever the remaining count
/// reaches zero.
/// </summary>
internal abstract class InputBuffer
{
	private byte[] buffer;

	private int remaining;

	private int position;

	public abstract void Refill();

	public abstract bool TryRefill();

	protected void SetBuffer(byte[] buffer, int remaining)
	{
		this.remaining = remaining;
		this.buffer = buffer;
		position = 0;
	}

	/// <summary>
	/// When count runs past the current buffer, whole buffers are dropped by refilling until the
	/// rest fits.
	/// </summary>
	public virtual void Skip(int count)
	{
		if (count > 0)
		{
			while (count > remaining)
			{
				count -= remaining;
				TryRefill();
			}
			position += count;
			remaining -= count;
		}
	}

	/// <summary>
	/// Classifies the marker value held in context.ajrb against expected. Some values return true
	/// after clearing it, some return true and leave it, and others make it call context.ajrh.lpd
	/// and check again. It returns false only when that call fails.
	/// </summary>
	public virtual bool ReadSymbol(DecoderContext context, int expected)
	{
		int action = 1;
		while (true)
		{
			if (context.ajrb < 192)
			{
				action = 2;
			}
			else if (context.ajrb < 208 || context.ajrb > 215)
			{
				action = 3;
			}
			else if (context.ajrb == 208 + (expected + 1 & 7) || context.ajrb == 208 + (expected + 2 & 7))
			{
				action = 3;
			}
			else if (context.ajrb == 208 + (expected - 1 & 7) || context.ajrb == 208 + (expected - 2 & 7))
			{
				action = 2;
			}
			else
			{
				action = 1;
			}
			switch (action)
			{
			case 1:
				context.ajrb = 0;
				return true;
			case 2:
				if (!context.ajrh.lpd())
				{
					return false;
				}
				continue;
			case 3:
				break;
			}
			break;
		}
		return true;
	}

	public virtual void Reset()
	{
	}

	/// <summary>
	/// Reads high byte first. If the second byte is unavailable, it returns false with only the
	/// high byte shifted into value.
	/// </summary>
	public virtual bool ReadUInt16(out int value)
	{
		if (!EnsureAvailable())
		{
			value = 0;
			return false;
		}
		remaining--;
		value = buffer[position] << 8;
		position++;
		if (!EnsureAvailable())
		{
			return false;
		}
		remaining--;
		value += buffer[position];
		position++;
		return true;
	}

	public virtual bool ReadByte(out int value)
	{
		if (!EnsureAvailable())
		{
			value = 0;
			return false;
		}
		remaining--;
		value = buffer[position];
		position++;
		return true;
	}

	/// <summary>
	/// Copies at most the bytes left in the current buffer and never refills; the return value says
	/// how many were copied.
	/// </summary>
	public virtual int ReadBytes(byte[] destination, int count)
	{
		int num = count;
		if (num > remaining)
		{
			num = remaining;
		}
		for (int i = 0; i < num; i++)
		{
			destination[i] = buffer[position];
			position++;
			remaining--;
		}
		return num;
	}

	public virtual bool EnsureAvailable()
	{
		if (remaining == 0)
		{
			return TryRefill();
		}
		return true;
	}
}

/*
 * Holds a capacity, a version and an int-keyed dictionary of ChannelState, each behind read and
 * write overloads. Every instance starts with its own empty dictionary, which Entries(value) can
 * replace outright.
 */
using System;
using System.Collections.Generic;

internal sealed class CodeTableSet
{
	private int capacity;
	private int version;
	private Dictionary<int, ChannelState> entries;

	internal CodeTableSet(int capacity, int version)
	{
		this.Capacity(capacity);
		this.Version(version);
		this.Entries(new Dictionary<int, ChannelState>());
	}

	internal int Capacity()
	{
		return this.capacity;
	}

	internal void Capacity(int value)
	{
		this.capacity = value;
	}

	internal int Version()
	{
		return this.version;
	}

	internal void Version(int value)
	{
		this.version = value;
	}

	internal Dictionary<int, ChannelState> Entries()
	{
		return this.entries;
	}

	internal void Entries(Dictionary<int, ChannelState> value)
	{
		this.entries = value;
	}
}

/*
 * Keeps per-instance resources in a table keyed by integer slot, with a list of freed slots that
 * Add8 reuses before it makes new keys. A shared static table holds default brushes, pens and
 * fonts, built once when the class is first used. Get tells the two apart by the sign bit of the
 * key: keys with the top bit set read the static defaults after that bit is cleared, and all other
 * keys read the instance table. Remove8 empties a slot but keeps its key, so the table count does
 * not shrink and the key can be handed out again.
 */
using System;
using System.Collections;

internal sealed class ResourceCache2
{
	/// <summary>
	/// Static defaults hold brushes under keys 0 to 5 and 18, pens under 6 to 8 and 19, and clones
	/// of the system default font under 10 to 17; key 9 is never filled.
	/// </summary>
	private static System.Collections.Hashtable defaults;
	/// <summary>
	/// Created on first use by GetResources; a value may be null after Remove8.
	/// </summary>
	private System.Collections.Hashtable resources;
	/// <summary>
	/// Keys released by Remove8, which Add8 takes oldest first.
	/// </summary>
	private System.Collections.ArrayList freeSlots;

	static ResourceCache2()
	{
		defaults = new System.Collections.Hashtable();
		// Each brush or pen is a clone of the shared System.Drawing instance; if cloning throws, a
		// new SolidBrush or Pen of the same color is stored under the same key instead.
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 0, (object) ((System.Drawing.Brush) System.Drawing.Brushes.White.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 0, (object) new System.Drawing.SolidBrush(System.Drawing.Color.White));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 1, (object) ((System.Drawing.Brush) System.Drawing.Brushes.LightGray.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 1, (object) new System.Drawing.SolidBrush(System.Drawing.Color.LightGray));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 2, (object) ((System.Drawing.Brush) System.Drawing.Brushes.Gray.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 2, (object) new System.Drawing.SolidBrush(System.Drawing.Color.Gray));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 3, (object) ((System.Drawing.Brush) System.Drawing.Brushes.DarkGray.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 3, (object) new System.Drawing.SolidBrush(System.Drawing.Color.DarkGray));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 4, (object) ((System.Drawing.Brush) System.Drawing.Brushes.Black.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 4, (object) new System.Drawing.SolidBrush(System.Drawing.Color.Black));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 5, (object) ((System.Drawing.Brush) System.Drawing.Brushes.Transparent.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 5, (object) new System.Drawing.SolidBrush(System.Drawing.Color.Transparent));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 6, (object) ((System.Drawing.Pen) System.Drawing.Pens.White.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 6, (object) new System.Drawing.Pen(System.Drawing.Color.White));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 7, (object) ((System.Drawing.Pen) System.Drawing.Pens.Black.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 7, (object) new System.Drawing.Pen(System.Drawing.Color.Black));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 8, (object) ((System.Drawing.Pen) System.Drawing.Pens.Transparent.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 8, (object) new System.Drawing.Pen(System.Drawing.Color.Transparent));
		}
		((System.Collections.Hashtable) defaults).Add((object) 10, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 11, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 12, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 13, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 14, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 15, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 16, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		((System.Collections.Hashtable) defaults).Add((object) 17, (object) ((System.Drawing.Font) System.Drawing.SystemFonts.DefaultFont.Clone()));
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 18, (object) ((System.Drawing.Brush) System.Drawing.Brushes.White.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 18, (object) new System.Drawing.SolidBrush(System.Drawing.Color.White));
		}
		try
		{
			((System.Collections.Hashtable) defaults).Add((object) 19, (object) ((System.Drawing.Pen) System.Drawing.Pens.Black.Clone()));
		}
		catch (System.Exception )
		{
			((System.Collections.Hashtable) defaults).Add((object) 19, (object) new System.Drawing.Pen(System.Drawing.Color.Black));
		}
	}

	protected internal System.Collections.Hashtable GetResources()
	{
		if (resources == null)
		{
			resources = new System.Collections.Hashtable();
		}
		return resources;
	}

	private System.Collections.ArrayList GetFreeSlots()
	{
		if (freeSlots == null)
		{
			freeSlots = new System.Collections.ArrayList();
		}
		return freeSlots;
	}

	public void Store(object a, int c)
	{
		if (a == null)
		{
			throw new System.Exception("Parameter 'resource' cannot be null");
		}
		// Store overwrites any value already at that key and does not touch the free list.
		GetResources()[(object) c] = a;
	}

	public void Add8(object a)
	{
		if (a == null)
		{
			throw new System.Exception("Parameter 'resource' cannot be null");
		}
		int c = 0;

		// Add8 reuses the oldest freed key first; otherwise the new key is the current count.
		// Example: with keys 0 to 2 in use and none freed, the new key is 3; after Remove8(1) the
		// count is still 3, and the next Add8 takes key 1.
		if (GetFreeSlots().Count > 0)
		{
			c = (int) GetFreeSlots()[0];
			GetFreeSlots().RemoveAt(0);
		}
		else
		{
			c = GetResources().Count;
		}
		Store(a, c);
	}

	public object Get(int a)
	{
		object c = null;
		// Example: key 4 with the top bit set, which is -2147483644, returns the default stored
		// under 4.
		if (!IsDefaultKey(a))
		{
			// Reading a freed key takes it off the free list, so Add8 will not hand it out again;
			// the value returned stays null until something is stored there.
			if (GetFreeSlots().Contains((object) a))
			{
				GetFreeSlots().Remove((object) a);
			}
			c = GetResources()[(object) a];
		}
		else
		{
			c = GetDefaultByKey(a);
		}
		return c;
	}

	public object Remove8(int a)
	{
		object c = GetResources()[(object) a];

		// The key stays in the table with a null value instead of being removed, which keeps Count
		// unchanged for the numbering in Add8.
		GetResources()[(object) a] = null;
		// Removing the same key twice lists it only once; the method returns the previous value,
		// or null if there was none.
		if (!GetFreeSlots().Contains((object) a))
		{
			GetFreeSlots().Add((object) a);
		}

		return c;
	}

	public void Clear()
	{
		// Clear resets only this instance; the static defaults are left as they are.
		if (resources != null)
		{
			resources.Clear();
		}
		if (freeSlots != null)
		{
			freeSlots.Clear();
		}
	}

	public bool Contains4(object a)
	{
		if (a == null)
		{
			throw new System.Exception("Parameter 'resource' cannot be null");
		}
		// Only the static defaults are searched, by value equality, so resources stored in this
		// instance are never found here.
		return defaults.ContainsValue(a);
	}

	public object GetDefault(GuiFontNames a)
	{
		// The enum value is cast to int and used directly as the key, without the top bit that Get
		// expects.
		return defaults[(object) ((int) a)];
	}

	private bool IsDefaultKey(int a)
	{
		// This is true exactly when the key is negative, that is, when its top bit is set.
		return (a & -2147483648) != 0;
	}

	private object GetDefaultByKey(int a)
	{
		// Clearing the top bit turns the tagged key back into the plain default key.
		a &= 2147483647;
		return defaults[(object) a];
	}
}

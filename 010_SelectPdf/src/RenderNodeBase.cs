/*
 * Base for render nodes, holding a title, level, enabled flag and two index-keyed maps of Bit
 * items. Getters return these fields. Setters forward layout values to Attributes and text values
 * to Storage. Subclasses supply child counting and Bit comparison. Storage has no initializer, so
 * a subclass must assign it before any Storage setter or ToString is used.
 */
using System;
using System.Collections.Generic;

public abstract partial class RenderNodeBase
{
    protected internal bool Enabled;
    protected internal ConnectionStatistics Storage;
    protected internal int Level;
    protected internal string Title;
    protected internal IDictionary<int, Bit> PrimaryItems = new Dictionary<int, Bit>();
    protected internal IDictionary<int, Bit> SecondaryItems = new Dictionary<int, Bit>();
    protected internal ChartLayoutOptions Attributes = new ChartLayoutOptions();
    protected internal ExtraProperties Extras = new ExtraProperties();
    protected internal string Label = StringTable.qdu(-1703006659);

    public abstract int CountChildren();

    public abstract int CompareNodes(Bit first, Bit second);

    protected RenderNodeBase()
    {
    }

    public virtual int CountEntries()
    {
        // The entry count is that of the larger map. For example, 3 primary and 5 secondary items
        // give 5.
        return Math.Max(PrimaryItems.Count, SecondaryItems.Count);
    }

    public virtual ConnectionStatistics GetStorage()
    {
        return Storage;
    }

    public virtual ChartLayoutOptions GetAttributes()
    {
        return Attributes;
    }

    public virtual ExtraProperties GetExtras()
    {
        return Extras;
    }

    public virtual string GetTitle()
    {
        return Title;
    }

    public virtual bool IsEnabled()
    {
        return Enabled;
    }

    public virtual int GetItemValue(int index)
    {
        Bit item = rrm(index);
        // An index with no item yields 0 rather than an exception.
        if (item == null)
        {
            return 0;
        }
        return item.nhx();
    }

    public virtual int GetLevel()
    {
        return Level;
    }

    public virtual int[] GetItemArray(int index)
    {
        Bit item = rrm(index);
        if (item == null)
        {
            return null;
        }
        return item.nhy();
    }

    public virtual bool CanExpand()
    {
        return false;
    }

    public virtual bool Matches(string name)
    {
        return false;
    }

    protected internal virtual void SetTitle(string title)
    {
        Title = title;
    }

    internal static string TrimKnownSuffix(string name)
    {
        if (name == null)
        {
            return null;
        }
        if (name.EndsWith(StringTable.qdu(-1703006782)))
        {
            return StreamHelper.jos(name, 0, name.Length - 5);
        }
        if (name.EndsWith(StringTable.qdu(-1703006754)))
        {
            return StreamHelper.jos(name, 0, name.Length - 7);
        }
        if (name.EndsWith(StringTable.qdu(-1703006744)))
        {
            return StreamHelper.jos(name, 0, name.Length - 11);
        }
        return name;
    }

    protected internal virtual void SetOrder(int value)
    {
        Attributes.SetUpperLimit(value);
    }

    protected internal virtual void SetCapacity(int value)
    {
        Attributes.SetLowerLimit(value);
    }

    protected internal virtual void SetLimit(int value)
    {
        Attributes.SetMidLimit(value);
    }

    protected internal virtual void SetOffset(int value)
    {
        Attributes.SetDelta(value);
    }

    protected internal virtual void SetOpacity(int value)
    {
        // The integer is widened to float unchanged.
        Attributes.SetOpacity((float)value);
    }

    protected internal virtual void SetStrength(int value)
    {
        Attributes.SetTolerance(value);
    }

    protected internal virtual void SetFlags(int value)
    {
        Attributes.SetMode(value);
    }

    protected internal virtual void SetCode(int value)
    {
        Storage.ywm(value);
    }

    protected internal virtual void SetHeader(string value)
    {
        Storage.ywj(value);
    }

    protected internal virtual void SetVisible(bool value)
    {
        Attributes.SetEnabled(value);
    }

    protected internal virtual void SetReadOnlyFlag(bool value)
    {
        // Sets or clears only bit 0 of the ywz value; -2 is every bit except bit 0, so the other
        // bits survive.
        if (value)
        {
            Storage.ywk(Storage.ywz() | 1);
        }
        else
        {
            Storage.ywk(Storage.ywz() & -2);
        }
    }

    protected internal virtual void SetBounds(int[] bounds)
    {
        // bounds must hold at least four values, passed in index order 0 to 3.
        Attributes.SetPoints(bounds[0], bounds[1], bounds[2], bounds[3]);
    }

    protected internal virtual void SetName(string value)
    {
        Storage.ywn(value);
    }

    protected internal virtual void SetText(string value)
    {
        Storage.ywk(value);
        // When ywj() still returns null, the same text also goes to ywm.
        if (Storage.ywj() == null)
        {
            Storage.ywm(value);
        }
    }

    public override string ToString()
    {
        string text = GetStorage().ywk();
        // An empty text falls back to the default type name.
        if (text.Length <= 0)
        {
            return base.ToString();
        }
        return text;
    }
}

/*
 * Stores drawing objects under integer tags. A tag with the top bit set reads from a static table
 * of cloned brushes, pens and fonts shared by every instance. Any other tag addresses a
 * per-instance item; Add5 hands these tags out, Remove4 frees them and Add5 reuses them. Both
 * per-instance collections are created lazily on first access.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

sealed class ResourceCache
{
    private Hashtable keyedItems;
    private ArrayList freeKeys;

    /// <summary>
    /// Keys 0 to 8 hold brushes and pens, 10 to 17 default-font clones, and 18 and 19 another brush
    /// and pen. Key 9 is never added, so a lookup for it yields null. The static constructor fills
    /// the table once.
    /// </summary>
    static Hashtable sharedResources = new Hashtable();

    static ResourceCache()
    {
        sharedResources.Add(0, System.Drawing.Brushes.White.Clone() as Brush);
        sharedResources.Add(1, System.Drawing.Brushes.LightGray.Clone() as Brush);
        sharedResources.Add(2, System.Drawing.Brushes.Gray.Clone() as Brush);
        sharedResources.Add(3, System.Drawing.Brushes.DarkGray.Clone() as Brush);
        sharedResources.Add(4, System.Drawing.Brushes.Black.Clone() as Brush);
        sharedResources.Add(5, System.Drawing.Brushes.Transparent.Clone() as Brush);
        sharedResources.Add(6, System.Drawing.Pens.White.Clone() as Pen);
        sharedResources.Add(7, System.Drawing.Pens.Black.Clone() as Pen);
        sharedResources.Add(8, System.Drawing.Pens.Transparent.Clone() as Pen);

        //Fonts
        sharedResources.Add(10, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        // Eight separate clones of Control.DefaultFont, so each key owns its own Font object.
        sharedResources.Add(11, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(12, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(13, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(14, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(15, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(16, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(17, System.Windows.Forms.Control.DefaultFont.Clone() as System.Drawing.Font);
        sharedResources.Add(18, System.Drawing.Brushes.White.Clone() as Brush);
        sharedResources.Add(19, System.Drawing.Pens.Black.Clone() as Pen);
    }

    protected internal Hashtable GetKeyedItems()
    {
        if (keyedItems == null)
        {
            keyedItems = new Hashtable();
        }

        return keyedItems;
    }

    private ArrayList GetFreeKeys()
    {
        if (freeKeys == null)
        {
            freeKeys = new ArrayList();
        }

        return freeKeys;
    }

    public void StoreAt(object val, int assigned)
    {
        if (val == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75601684));
        }

        // Overwrites whatever was at that tag and leaves the free list alone, so storing at a
        // freed tag does not take it off the list.
        GetKeyedItems()[assigned] = val;
    }

    public void Add5(object val)
    {
        if (val == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75601669));
        }

        // Reuses the oldest freed tag first, otherwise takes the item count. Example: with tags 0,
        // 1 and 2 stored, Remove4(1) leaves Count at 3 and the free list [1], so the next Add5
        // gets 1 and the one after that gets 3.
        int tag = 0;
        if (GetFreeKeys().Count > 0)
        {
            tag = (int)GetFreeKeys()[0];
            GetFreeKeys().RemoveAt(0);
        }
        else
        {
            tag = GetKeyedItems().Count;
        }

        StoreAt(val, tag);
    }

    // Получение объекта по его идентификатору
    public object GetItem(int tag)
    {
        object val = null;

        // A tag with the top bit set never touches the per-instance tables.
        if (!IsStatic(tag))
        {
            // Reading a freed tag takes it off the free list, so Add5 will not hand it out later.
            if (GetFreeKeys().Contains(tag))
            {
                GetFreeKeys().Remove(tag);
            }

            // A tag that was never stored yields null from the Hashtable instead of an exception.
            val = GetKeyedItems()[tag];
        }
        else
        {
            val = GetStaticResource(tag);
        }

        return val;
    }

    public object Remove4(int tag)
    {
        var val = GetKeyedItems()[tag];

        // The key is kept with a null value rather than removed, so Count never shrinks and the
        // next fresh tag from Add5 stays past every tag already issued. Freeing an already-free
        // tag returns null and does not list it twice.
        GetKeyedItems()[tag] = null;
        if (!GetFreeKeys().Contains(tag))
        {
            GetFreeKeys().Add(tag);
        }

        return val;
    }

    public void Clear()
    {
        if (keyedItems != null)
        {
            keyedItems.Clear();
        }

        if (freeKeys != null)
        {
            freeKeys.Clear();
        }
    }

    public bool ContainsResource(object val)
    {
        if (val == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75601674));
        }
        else
        {
            // Only the shared table is searched; items stored on this instance are not.
            return sharedResources.ContainsValue(val);
        }
    }

    public object GetSharedResource(BrushKey color)
    {
        // The BrushKey value is used directly as the shared-table key, without the top-bit flag.
        return sharedResources[(int)color];
    }

    #region Private API

    // Маска, определяющая статический (TRUE) или динамический (FALSE) объект
    const int m_staticMask = unchecked((int)0x80000000);

    /// <summary>
    /// True when bit 31, the sign bit, is set, which means for any negative tag.
    /// </summary>
    bool IsStatic(int val)
    {
        return (val & m_staticMask) != 0;
    }

    object GetStaticResource(int tag)
    {
        // Clearing the flag leaves the shared-table key; for example, a flagged tag whose low bits
        // are 4 returns the black brush clone.
        tag &= ~m_staticMask;
        return sharedResources[tag];
    }

    #endregion
}

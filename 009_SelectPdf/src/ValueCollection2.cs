/*
 * Keeps a list of vertical spans that are merged as they are added, and answers where the span
 * covering a given value begins. Add gathers every stored span that overlaps the new one, joins
 * them into one union, stores that union and removes the spans it absorbed. The lookup methods
 * probe with a span built from the value and 1, and report the start of the span they hit.
 */
using System;
using System.Collections;

internal sealed class ValueCollection2
{
    public ValueCollection2()
    {
        this.spans = new ArrayList();
    }

    internal int GetCount()
    {
        return this.spans.Count;
    }

    /// <summary>
    /// The union is added before the absorbed spans are removed. Removal goes by item through
    /// ArrayList.Remove, so the new union stays in the list.
    /// </summary>
    public void Add(VerticalSpan span)
    {
        if (span == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621190));
        }
        VerticalSpan[] array = this.FindOverlapping(span);
        VerticalSpan merged = this.MergeInto(array, span);
        this.spans.Add(merged);
        this.RemoveAll(array);
    }

    /// <summary>
    /// One hit gives that span's start. Several hits give the smaller start of the first two only.
    /// No hit returns the value unchanged. FindOverlapping always returns an array, never null.
    /// </summary>
    public float GetLowestValue(float value)
    {
        float num = value;
        VerticalSpan probe = new VerticalSpan(value, 1f);
        VerticalSpan[] array = this.FindOverlapping(probe);
        if (array != null)
        {
            if (array.Length == 1)
            {
                num = array[0].Start();
                return num;
            }
        }
        if (array != null && array.Length > 1)
        {
            VerticalSpan first = array[0];
            VerticalSpan second = array[1];
            if (first.Start() < second.Start())
            {
                num = first.Start();
            }
            else
            {
                num = second.Start();
            }
        }
        return num;
    }

    /// <summary>
    /// Same as GetLowestValue, except that a probe that hits nothing gives 0 instead of the value.
    /// </summary>
    public float GetLowestValueOrZero(float value)
    {
        float num = value;
        VerticalSpan probe = new VerticalSpan(value, 1f);
        VerticalSpan[] array = this.FindOverlapping(probe);
        if (array != null && array.Length == 1)
        {
            num = array[0].Start();
        }
        else if (array != null && array.Length > 1)
        {
            VerticalSpan first = array[0];
            VerticalSpan second = array[1];
            if (first.Start() < second.Start())
            {
                num = first.Start();
            }
            else
            {
                num = second.Start();
            }
        }
        else if (array.Length == 0)
        {
            num = 0f;
        }
        return num;
    }

    public void Clear()
    {
        this.spans.Clear();
    }

    /// <summary>
    /// Linear scan over every stored span, so each lookup costs time proportional to the number of
    /// spans.
    /// </summary>
    private VerticalSpan[] FindOverlapping(VerticalSpan span)
    {
        if (span == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621199));
        }
        ArrayList arrayList = new ArrayList();
        int i = 0;
        int count = this.spans.Count;
        while (i < count)
        {
            VerticalSpan item = (VerticalSpan)this.spans[i];
            if (span.Overlaps(item))
            {
                arrayList.Add(item);
            }
            i++;
        }
        return (VerticalSpan[])arrayList.ToArray(typeof(VerticalSpan));
    }

    private void Remove(VerticalSpan span)
    {
        if (span == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621300));
        }
        this.spans.Remove(span);
    }

    private void RemoveAll(VerticalSpan[] items)
    {
        if (items == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621285));
        }
        int i = 0;
        int num = items.Length;
        while (i < num)
        {
            VerticalSpan item = items[i];
            this.spans.Remove(item);
            i++;
        }
    }

    /// <summary>
    /// Folds VerticalSpan.Union over the items, joining each item that overlaps the span built so
    /// far.
    /// </summary>
    private VerticalSpan MergeInto(VerticalSpan[] items, VerticalSpan span)
    {
        if (items == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621290));
        }
        if (span == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75621267));
        }
        int i = 0;
        int num = items.Length;
        while (i < num)
        {
            VerticalSpan item = items[i];
            if (span.Overlaps(item))
            {
                span = VerticalSpan.Union(span, item);
            }
            i++;
        }
        return span;
    }

    /// <summary>
    /// Holds VerticalSpan objects in the order they were added.
    /// </summary>
    private ArrayList spans;
}

/*
 * Keeps a set of float spans so that each call to Add folds a new span into the stored spans it
 * touches, and answers position queries against them. Add runs FindIntersecting, then Merge, then
 * RemoveRegions, all over the shared fRegions list. The two hit queries reuse FindIntersecting
 * with a probe span built from the queried value. Clear empties the list, after which both queries
 * return their input unchanged.
 */
using System;
using System.Collections;

/// <summary>
/// Keeps a list of spans, merging each added span with the spans it intersects
/// </summary>
internal sealed class ShapeList
{
    /// <summary>
    /// Stored spans in insertion order, with each merged span appended at the end; entries change
    /// only through Add, Clear and the remove helpers.
    /// </summary>
    private ArrayList fRegions;
    /// <summary>
    /// constructor
    /// </summary>
    public ShapeList()
    {
        //
        // Initialize private members
        //
        fRegions = new ArrayList();
    }

    /// <summary>
    /// Adds a span, merged with the spans it intersects
    /// </summary>
    /// <param name="region">span to add</param>
    public void Add(Span2 region)
    {
        if (region == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602606));
        }

        // Only spans that intersect the new span itself are collected; the result is an empty
        // array, never null, when nothing intersects.
        Span2[] iArray = FindIntersecting(region);

        // Adding a span that touches two stored spans yields one union covering all three; with no
        // hits the new span passes through unchanged.
        Span2 iRegion = Merge(iArray, region);

        // The merged span is appended before the originals are removed; ArrayList.Remove takes the
        // first matching entry, so the earlier originals are deleted rather than this new last
        // entry.
        fRegions.Add(iRegion);

        RemoveRegions(iArray);
    }


    /// <summary>
    /// Returns the start of the intersecting span, or the given value when none intersects
    /// </summary>
    /// <param name="value">position to test</param>
    /// <returns>Returns the computed position</returns>
    public float HitDistance(float value)
    {
        Span2[] iArray;
        float iValueY = value;

        Span2 iRegion;
        Span2 iRegion1;
        // Probe span built from the queried value and 1.0f; any stored span intersecting it counts
        // as a hit.
        Span2 iNewRegion = new Span2(value, 1.0f);

        iArray = FindIntersecting(iNewRegion);

        // One hit returns its start. With two or more, only the first two in list order are
        // compared and the smaller start wins, so starts 10 and 4 give 4. No hit leaves value as
        // the result.
        if (iArray != null && iArray.Length == 1)
        {
            iValueY = iArray[0].Start();
        }
        else if (iArray != null && iArray.Length > 1)
        {
            iRegion = iArray[0];
            iRegion1 = iArray[1];

            if (iRegion.Start() < iRegion1.Start())
            {
                iValueY = iRegion.Start();
            }
            else
            {
                iValueY = iRegion1.Start();
            }
        }

        return iValueY;
    }

    /// <summary>
    /// Returns the start of the intersecting span
    /// </summary>
    /// <param name="value">position to test</param>
    /// <returns>Returns the computed position</returns>
    public float HitDistanceOrZero(float value)
    {
        Span2[] iArray;
        float iValueX = value;
        Span2 iRegion;
        Span2 iRegion1;
        Span2 iNewRegion = new Span2(value, 1.0f);

        iArray = FindIntersecting(iNewRegion);

        // Same selection as HitDistance: one hit gives its start, and the multi-hit case below
        // picks the smaller of the first two starts.
        if (iArray != null && iArray.Length == 1)
        {
            iValueX = iArray[0].Start();

        }

        if (iArray != null && iArray.Length > 1)
        {
            iRegion = iArray[0];
            iRegion1 = iArray[1];

            if (iRegion.Start() < iRegion1.Start())
            {
                iValueX = iRegion.Start();
            }
            else
            {
                iValueX = iRegion1.Start();
            }
        }
        else if (iArray == null)
        {
            iValueX = 0.0f;
        }



        return iValueX;
    }

    /// <summary>
    /// clears remembered regions.
    /// </summary>
    public void Clear()
    {
        fRegions.Clear();
    }


    /// <summary>
    /// Returns a list of intersecting regions.
    /// </summary>
    /// <param name="a">span to test</param>
    /// <returns>Returns intersecting regions</returns>
    private Span2[] FindIntersecting(Span2 a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602583));
        }

        ArrayList iArrayList = new System.Collections.ArrayList();

        for (int i = 0; i < fRegions.Count; i++)
        {
            Span2 iClipRegion = (Span2)this.fRegions[i];

            if (a.Intersects(iClipRegion) == true)
            {
                iArrayList.Add(iClipRegion);
            }
        }

        // ToArray with typeof(Span2) builds a typed array, which the callers index directly.
        return (Span2[])iArrayList.ToArray(typeof(Span2));
    }

    /// <summary>
    /// remove a region from list
    /// </summary>
    /// <param name="a">region to remove</param>
    private void RemoveRegion(Span2 a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602588));
        }

        fRegions.Remove(a);
    }




    /// <summary>
    /// Removes array of regions
    /// </summary>
    /// <param name="a">array of regions</param>
    private void RemoveRegions(Span2[] a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602573));
        }

        for (int i = 0; i < a.Length; i++)
        {
            Span2 iRegion = a[i];

            fRegions.Remove(iRegion);
        }
    }

    /// <summary>
    /// Merges the span with each intersecting span of the given array
    /// </summary>
    /// <param name="a">array of spans</param>
    /// <param name="c">span to merge</param>
    /// <returns>Returns the merged span</returns>
    private Span2 Merge(Span2[] a, Span2 c)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602674));
        }

        if (c == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602683));
        }

        // Each span is tested against c as it grows through earlier unions, not against the span
        // originally passed in.
        for (int i = 0; i < a.Length; i++)
        {
            Span2 iRegion = a[i];

            if (c.Intersects(iRegion) == true)
            {
                c = Span2.Union(c, iRegion);
            }
        }
        return c;
    }


}

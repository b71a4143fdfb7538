/*
 * Keeps a static registry of character-range groups, each pairing code-point ranges with font
 * names, and finds the first group whose ranges hold a given character.
 */
using System;
using System.Collections.Generic;

internal
sealed
class CharRangeSet
{
    
    static List<CharRangeSet> sets;
    
    CharRange[] ranges;
    
    String[] names;
    
    static
    CharRangeSet()
    {
        // The registry starts with one group covering 0–591 and 1024–1327 under a single decoded
        // name.
        sets = new List<CharRangeSet>();
        sets.Add(new CharRangeSet(new CharRange[]
        {
            new CharRange(0, 591),
            new CharRange(1024, 1327)
        }, new String[]
        {
            StringResolver.Decode(-75753657)
        }));
    }
    
    internal
    static
    CharRangeSet
    Find(char ch)
    {
        CharRangeSet selectedBl = null;
        // Scans groups in insertion order and returns the first match, or null when no group
        // contains the character.
        foreach (CharRangeSet curr in sets)
        {
            if (curr.Contains(ch))
            {
                selectedBl = curr;
                return selectedBl;
            }
        }
        return null;
    }
    
    public
    bool
    Contains(char ch)
    {
        // Returns true as soon as any range's hul check accepts the character.
        foreach (CharRange range in Ranges())
        {
            if (range.hul(ch))
                return true;
        }
        return false;
    }
    
    /// <summary>
    /// Both arrays are stored as passed, without copying, so later changes by the caller show
    /// through Ranges and Names.
    /// </summary>
    public
    CharRangeSet(CharRange[] ranges, String[] fonts)
    {
        this.SetRanges(ranges);
        this.SetNames(fonts);
    }
    
    public
    CharRange[]
    Ranges()
    {
        return this.ranges;
    }
    
    void
    SetRanges(CharRange[] value)
    {
        this.ranges = value;
    }
    
    public
    String[]
    Names()
    {
        return this.names;
    }
    
    void
    SetNames(String[] value)
    {
        this.names = value;
    }
}

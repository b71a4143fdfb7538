/*
 * Keeps a selection field's item store and its chosen index or indices. The item store is created
 * on first use and handed to nkw().arpp under a resolved key. Every setter checks against the item
 * count, then writes the choice back through nkw().arpu as an ObjectArray2. A single choice is
 * kept in voice and a multiple choice in voices_indices, and each is written separately.
 */
using System;

abstract class SelectionBase : VisualElement
{
    /// <summary>
    /// Created on the first GetItems call and registered once, so later callers share this same
    /// instance.
    /// </summary>
    private ItemStore voices;
    /// <summary>
    /// -1 means nothing is selected yet; SetSelectedIndex only ever stores an index inside the item
    /// range.
    /// </summary>
    private int voice = -1;
    /// <summary>
    /// Starts as an empty array, not null, so GetSelectedIndices returns an empty array before any
    /// set.
    /// </summary>
    private int[] voices_indices = new int[]{};

    public SelectionBase(DocumentCanvas canvas, string name) : base(canvas, name)
    {
    }

    internal SelectionBase()
    {
    }

    public ItemStore GetItems()
    {
        if (voices == null)
        {
            voices = new ItemStore();
            nkw().arpp(StringResolver.Decode(-75578241), voices);
        }

        return voices;
    }

    public int GetSelectedIndex()
    {
        return voice;
    }

    public void SetSelectedIndex(int value)
    {
        // The check uses the item count, so with an empty store every index is rejected, including
        // 0.
        if (value < 0 || value >= GetItems().GetCount())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75578251));
        }

        // An unchanged index makes no arpu call, so setting the same value twice writes once.
        if (voice != value)
        {
            voice = value;
            nkw().arpu(StringResolver.Decode(-75685020), new ObjectArray2(new int[] { voice }));
        }
    }

    public string GetSelectedName()
    {
        return voices[voice].GetSecond();
    }

    public void SetSelectedByName(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75578343));
        }

        // Items are matched on their first value. If none match, voice keeps its previous value.
        for (int i = 0; i < GetItems().GetCount(); i++)
        {
            if (value == voices[i].GetFirst())
            {
                voice = i;
                break;
            }
        }

        TextPair v = voices[voice];
        if (v.GetFirst() != value && v.GetSecond() != value)
        {
            v.SetSecond(value);
        }
        // This write always happens, unlike in SetSelectedIndex, even when nothing changed.
        nkw().arpu(StringResolver.Decode(-75685020), new ObjectArray2(new int[] { voice }));
    }

    public TextPair GetSelectedItem()
    {
        return voices[voice];
    }

    internal int[] GetSelectedIndices()
    {
        return voices_indices;
    }

    internal void SetSelectedIndices(int[] value)
    {
        // All entries are checked before anything is stored, so one bad index leaves the previous
        // selection in place.
        foreach (int index in value)
        {
            if (index < 0 || index >= GetItems().GetCount())
            {
                throw new ArgumentOutOfRangeException(StringResolver.Decode(-75578251));
            }
        }
        voices_indices = value;
        // The array is always stored, but only an array with two or more entries is passed to
        // arpu.
        if (voices_indices.Length > 1)
        {
            nkw().arpu(StringResolver.Decode(-75685020), new ObjectArray2(voices_indices));
        }
    }

    internal override void DrawContent()
    {
        base.DrawContent();
    }

    protected override void ApplyComboStyle()
    {
        base.ApplyComboStyle();
        nkw().arpu(StringResolver.Decode(-75618882), new PdfName(StringResolver.Decode(-75578323)));
    }
}

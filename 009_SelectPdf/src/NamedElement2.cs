/*
 * Keeps a name inside a WaveSource content object and tracks visible, selected, locked and opacity
 * values. Each real change of those four values is written into the object returned by
 * GetObservers. The name itself lives in the content, read through FilePath and written through
 * SetFilePath, so replacing the content through SetContent also changes the reported name.
 * Initialize registers OnContentChanged as a changing handler and writes an initial entry. Each
 * time the handler fires, it stores a reference to whichever content object is current at that
 * moment.
 */
using System;

/// <summary>
/// A named element backed by a content source that reports its property changes.
/// </summary>
internal sealed class NamedElement2 : NodeBase
{
    /// <summary>
    /// the content
    /// </summary>
    private WaveSource content;

    /// <summary>
    /// the visible flag
    /// </summary>
    private bool visible;

    /// <summary>
    /// the selected flag
    /// </summary>
    private bool selected;

    /// <summary>
    /// the locked flag.
    /// </summary>
    private bool locked;

    /// <summary>
    /// the opacity
    /// </summary>
    private float opacity = 1f;

    /// <summary>
    /// Initializes a new instance of the<see cref="NamedElement2"/> class.
    /// </summary>
    /// <param name="a">The name.</param>
    /// <exception cref="ArgumentNullException">a</exception>
    public NamedElement2(string a)
    {
        // A null name is rejected before a WaveSource is built, and SetContent also rejects null,
        // so the content field is never null.
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75564889));
        }

        this.content = new WaveSource(a);
    }

    /// <summary>
    /// Gets the opacity.
    /// </summary>
    public float GetOpacity()
    {
        return this.opacity;
    }

    /// <summary>
    /// Sets the opacity.
    /// </summary>
    /// <exception cref="ArgumentOutOfRangeException">value</exception>
    public void SetOpacity(float a)
    {
        // Accepted values run from -1 to 1 inclusive: 1.5 or -1.5 throws, while -0.5 is stored.
        if (a > 1f || a < -1f)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75564878));
        }

        // Setting the current value again writes nothing to the observers; only a real change is
        // recorded.
        if (this.opacity != a)
        {
            this.opacity = a;
            this.GetObservers()
            .SetFloat(StringResolver.Decode(-75564878), this.opacity);
        }
    }

    /// <summary>
    /// Gets the name.
    /// </summary>
    public string GetName()
    {
        return this.content.FilePath();
    }

    /// <summary>
    /// Sets the name.
    /// </summary>
    /// <param name="a">The name.</param>
    /// <exception cref="ArgumentNullException">value</exception>
    /// <exception cref="ArgumentException">value</exception>
    public void SetName(string a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75573786));
        }

        if (a.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75564977));
        }

        // Unlike the flag setters, a name change goes only to the content object and writes
        // nothing to the observers here; an empty name is rejected above, but a name of only
        // spaces passes.
        if (a != this.content.FilePath())
        {
            this.content.SetFilePath(a);
        }
    }

    /// <summary>
    /// Gets the content.
    /// </summary>
    public WaveSource GetContent()
    {
        return this.content;
    }

    /// <summary>
    /// Sets the content.
    /// </summary>
    /// <param name="a">The content.</param>
    /// <exception cref="ArgumentNullException">value</exception>
    public void SetContent(WaveSource a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75576315));
        }

        // The new content is stored without writing to the observers; a reference to it reaches
        // them only when OnContentChanged next runs.
        if (a != this.content)
        {
            this.content = a;
        }
    }

    /// <summary>
    /// Gets the visible flag.
    /// </summary>
    public bool GetVisible()
    {
        return this.visible;
    }

    /// <summary>
    /// Sets the visible flag.
    /// </summary>
    public void SetVisible(bool a)
    {
        // The visible, selected and locked setters follow the same pattern: compare, store, then
        // write the new value under their own key.
        if (this.visible != a)
        {
            this.visible = a;
            this.GetObservers()
            .SetBool(StringResolver.Decode(-75564956), this.visible);
        }
    }

    /// <summary>
    /// Gets the selected flag.
    /// </summary>
    public bool GetSelected()
    {
        return this.selected;
    }

    /// <summary>
    /// Sets the selected flag.
    /// </summary>
    public void SetSelected(bool a)
    {
        if (this.selected != a)
        {
            this.selected = a;
            this.GetObservers()
            .SetBool(StringResolver.Decode(-75565046), this.selected);
        }
    }

    /// <summary>
    /// Gets the locked flag.
    /// </summary>
    public bool GetLocked()
    {
        return this.locked;
    }

    /// <summary>
    /// Sets the locked flag.
    /// </summary>
    public void SetLocked(bool a)
    {
        if (a != this.locked)
        {
            this.locked = a;
            this.GetObservers()
            .SetBool(StringResolver.Decode(-75565049), this.locked);
        }
    }

    /// <summary>
    /// Does the initialize.
    /// </summary>
    protected override void Initialize()
    {
        base.Initialize();
        this.GetObservers()
        .AddChangingHandler(new FrameHandler(this.OnContentChanged));
        // The resolved string used as the parameter name for a null content is also the PdfName
        // value written here and the key written by OnContentChanged.
        this.GetObservers().SetEntry(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75576315)));
    }

    /// <summary>
    /// Stores a reference to the content when the properties change.
    /// </summary>
    /// <param name="a">The source of the event.</param>
    /// <param name="c">The event data.</param>
    private void OnContentChanged(object a, ContextEventArgs2 c)
    {
        // A fresh ValueReference to the current content is written on every call, so a content
        // replaced through SetContent is picked up the next time the handler fires.
        this.GetObservers().SetEntry(StringResolver.Decode(-75576315), new ValueReference(this.content));
    }
}

/// <summary>
/// VersionedFlags holds an array payload and an integer flag value. When handlers are registered,
/// it adds each of them to the dictionary under a fixed name, but only if that name is not already
/// present, so entries added earlier win. Payload and Flags are read at that point, so they must be
/// set before RegisterHandlers runs.
/// </summary>
internal sealed class VersionedFlags : CompositeBase
{
    #region Fields (3) 

    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private static readonly int length = 0;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray payload;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private int flags;
    #endregion Fields 

    #region Methods (7) 

    // Public Methods (4) 

    public PdfArray Payload ()
    {
        return payload;
    }

    public void Payload (PdfArray a)
    {
        if (!object.ReferenceEquals (payload, a))
        {
            payload = a;
        }
    }

    public int Flags ()
    {
        return flags;
    }

    public void Flags (int a)
    {
        // Values that fail IsValidFlags throw, and flags keeps its previous value.
        if (!IsValidFlags (a))
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        if (flags != a)
        {
            flags = a;
        }
    }

    // Protected Methods (2) 

    [System.Runtime.CompilerServices.SpecialName]
    protected override int GetLength2 ()
    {
        return length;
    }

    protected override void RegisterHandlers ()
    {
        base.RegisterHandlers ();
        
        if (!ContainsName (StringResolver.Decode (-75527534)))
        {
            ObjectUri structure = new ObjectUri (StringResolver.Decode (-75527534));
            AddItem (structure, Payload ());
        }
        
        if (!ContainsName (StringResolver.Decode (-75502151)))
        {
            // The flag value is widened to long for the numeric entry.
            FixedValue number = new FixedValue ((long)Flags ());
            AddNamedItem (StringResolver.Decode (-75502151), number);
        }
    }

    // Private Methods (1) 

    private bool IsValidFlags (int a)
    {
        // Accepts a value only when it shares a bit with 47 (binary 101111); for example 16
        // passes, while 64 and 0 fail.
        return ((a & 47) > 0);
    }
    #endregion Methods 
}

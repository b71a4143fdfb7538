/// <summary>
/// EncryptedContainer builds a dictionary from the PageView and writes two zero-filled slots after
/// its items, recording where they sit in the output. The constructor registers OnDocumentSaved, so
/// after the whole file is written the handler goes back to those positions. It writes four offset
/// numbers into the range slot, reads every byte outside the contents slot, passes them to the
/// locale's CertificateContext, and writes the result into the contents slot. All patching is done
/// in place, so the slot sizes fixed during WriteTo limit what can be written later.
/// </summary>
internal sealed class EncryptedContainer : NamedObjectTable
{
    #region Fields (4) 

    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private PageView pageView;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private int contentsStart = 0;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private int contentsEnd = 0;
    [System.Diagnostics.DebuggerBrowsable (System.Diagnostics.DebuggerBrowsableState.Never)]
    private int byteRangeOffset = 0;
    #endregion Fields 

    #region Constructors (1) 

    public EncryptedContainer (Document2 a, PageView c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        if (c == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        pageView = c;
        
        // For a read-only view, a trailer dictionary referring back to this object is added, and
        // PrepareEntries later calls AddReferenceEntry.
        if (c.IsReadOnly ())
        {
            NamedObjectTable viewerPreferenceDictionary = new NamedObjectTable ();
            
            viewerPreferenceDictionary.AddNamedItem (StringResolver.Decode (-75564811), 
                                                   new WrappedSource (this));
            
            a.GetTrailer ().SetNamed (StringResolver.Decode (-75619217), viewerPreferenceDictionary);
        }
        
        // Registered here so the in-place patching runs only once the document, this dictionary
        // included, has been fully written.
        a.AddDocumentSavedHandler (new ActionWrapper (OnDocumentSaved));
    }
    #endregion Constructors 

    #region Methods (15) 

    // Public Methods (1) 

    public override void WriteTo (CompressingWriter a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901133));
        }
        
        // Entries are set at write time, so the PageView values current then, not at construction,
        // are what appear.
        PrepareEntries ();
        PrepareTextEntries ();
        
        base.WriteTo (a);
    }

    // Internal Methods (1) 

    internal override void WriteItems (CompressingWriter a)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901133));
        }
        
        base.WriteItems (a);
        
        // The slots follow the normal items, and their offsets can only be recorded while this
        // write is in progress.
        WriteContentsPlaceholder (a);
        WriteByteRangePlaceholder (a);
    }

    // Private Methods (13) 

    private void PrepareEntries ()
    {
        if (pageView.IsReadOnly ())
        {
            AddReferenceEntry ();
        }

        
        SetTypeName ();
        SetFilterName ();
        SetLocaleEntry ();
        SetDateEntry ();
        SetSubFilterName ();
        SetReferenceName ();
    }

    private void PrepareTextEntries ()
    {
        AddDescriptionEntry ();
        AddCommentEntry ();
        AddKeywordsEntry ();
    }

    private void AddCommentEntry ()
    {
        if (pageView.GetComment () != null)
        {
            TextString altLangTag = new TextString (pageView.GetComment ());
            SetNamed (StringResolver.Decode (-75570909), altLangTag);
        }
    }

    private void AddKeywordsEntry ()
    {
        if (pageView.GetKeywords () != null)
        {
            TextString actText = new TextString (pageView.GetKeywords ());
            SetNamed (StringResolver.Decode (-75570894), actText);
        }
    }

    private void SetTypeName ()
    {
        ObjectUri first = ToKey (StringResolver.Decode (-75527449));
        ObjectUri second = ToKey (StringResolver.Decode (-75619178));
        
        SetKeyed (first, second);
    }

    private void SetLocaleEntry ()
    {
        TextString id;
        
        // A null locale name falls back to a fixed string; GetLocale itself must not be null.
        if (pageView.GetLocale ().GetName () == null)
        {
            id = new TextString (StringResolver.Decode (-75633523));
        }
        else
        {
            id = new TextString (pageView.GetLocale ().GetName ());
        }

        SetNamed (StringResolver.Decode (-75528125), id);
    }

    private void SetDateEntry ()
    {
        System.DateTime moddate = System.DateTime.Now;
        
        // DateTime.MinValue counts as unset, and the current local time is used instead.
        if (pageView.GetCreated () != System.DateTime.MinValue)
        {
            moddate = pageView.GetCreated ();
        }

        DateTimeSetting dt = new DateTimeSetting (moddate);
        SetNamed (StringResolver.Decode (-75685696), dt);
    }

    private void AddDescriptionEntry ()
    {
        if (pageView.GetDescription () != null)
        {
            TextString s = new TextString (pageView.GetDescription ());
            SetNamed (StringResolver.Decode (-75570922), s);
        }
    }

    private void SetFilterName ()
    {
        ObjectUri first = ToKey (StringResolver.Decode (-75618882));
        ObjectUri second = ToKey (StringResolver.Decode (-75619178));
        
        SetKeyed (first, second);
    }

    private void SetSubFilterName ()
    {
        ObjectUri first = ToKey (StringResolver.Decode (-75501114));
        ObjectUri second = ToKey (StringResolver.Decode (-75896945));
        
        SetKeyed (first, second);
    }

    private void SetReferenceName ()
    {
        ObjectUri first = ToKey (StringResolver.Decode (-75570824));
        ObjectUri second = ToKey (StringResolver.Decode (-75924284));
        
        SetKeyed (first, second);
    }

    private void WriteContentsPlaceholder (CompressingWriter a)
    {
        a.WriteString (StringResolver.Decode (-75924236));
        
        contentsStart = (int)a.GetBaseStream ().Length;
        
        // The slot holds twice the signature size plus two bytes, so a size of 4096 reserves 8194
        // zero bytes; if GetLocale is not a CertificateContext, the `as` cast yields null and this
        // line throws.
        byte[] password = new byte[((int)(pageView.GetLocale () as CertificateContext).GetSignatureSize () * 2) + 2];
        a.WriteBytes (password);
        
        contentsEnd = (int)a.GetBaseStream ().Length;
        
        a.WriteString (StringResolver.Decode (-75751888));
    }

    private void WriteByteRangePlaceholder (CompressingWriter a)
    {
        a.WriteString (StringResolver.Decode (-75924347));
        
        // Recorded before the filler so the handler knows where the range slot starts.
        byteRangeOffset = (int)a.GetLength ();
        
        // Thirty-two copies of a fixed filler string reserve the room the four range numbers are
        // later written into; the stream is not resized.
        for (int i = 0; i < 32; i++)
        {
            a.WriteString (StringResolver.Decode (-75665965));
        }
        
        a.WriteString (StringResolver.Decode (-75924312));
    }
    #endregion Methods 

    #region Event Handlers (1) 

    private void OnDocumentSaved (object a, StreamEventArgs c)
    {
        if (a == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        if (c == null)
        {
            throw new System.Exception (StringResolver.Decode (-75901179));
        }
        
        int offsetAfterReservation;

        byte[] pwPath = new byte[contentsStart];
        byte[] encData;
        
        // Second range length is file length minus contentsEnd; for example, a 20000-byte file
        // with contentsEnd 9000 gives 11000.
        int length = (int)c.Stream ().GetLength () - contentsEnd;
        
        encData = new byte[length];

        string id1 = StringResolver.Decode (-75924006);
        // Both offsets are followed by the same filler string the slot was padded with, while the
        // final length is written bare.
        string o = contentsStart.ToString () + StringResolver.Decode (-75665965);
        string u = contentsEnd.ToString () + StringResolver.Decode (-75665965);
        string l = length.ToString ();
        
        // Each write returns the position after its text, so the four pieces land one after
        // another from byteRangeOffset.
        offsetAfterReservation = WriteAsciiAt (c.Stream (), id1, byteRangeOffset);
        offsetAfterReservation = WriteAsciiAt (c.Stream (), o, offsetAfterReservation);
        offsetAfterReservation = WriteAsciiAt (c.Stream (), u, offsetAfterReservation);
        WriteAsciiAt (c.Stream (), l, offsetAfterReservation);

        #region Read

        // Both ranges are read after the numbers are patched in, so the bytes handed on include
        // the filled-in range values.
        c.Stream ().SetPosition (0);
        c.Stream ().GetBaseStream ().Read (pwPath, 0, pwPath.Length);
        
        c.Stream ().SetPosition (contentsEnd);
        c.Stream ().GetBaseStream ().Read (encData, 0, encData.Length);

        #endregion

        System.Byte[] encPw = (pageView.GetLocale () as CertificateContext).PadToSignatureSize (new byte[][] { pwPath, encData });
        
        // A null or empty result from PadToSignatureSize throws before anything is written into
        // the contents slot.
        if (encPw == null || encPw.Length == 0)
        {
            throw new System.Exception (StringResolver.Decode (-75896931));
        }
        
        TextString byteArrayPdfString = new TextString (encPw);
        byteArrayPdfString.SetHexEncoded (false);
        
        // The result overwrites the zero-filled slot starting at contentsStart, as TextString
        // bytes with hex encoding turned off.
        c.Stream ().SetPosition (contentsStart);
        c.Stream ().WriteBytes (byteArrayPdfString.ToBytes (c.Stream ().GetCurrentSink ()));
    }

    private int WriteAsciiAt (CompressingWriter a, string c, int e)
    {
        byte[] asciiByteCollection = System.Text.Encoding.ASCII.GetBytes (c);
        
        a.SetPosition (e);
        a.GetBaseStream ().Write (asciiByteCollection, 0, asciiByteCollection.Length);
        
        // Returns e plus the string length, which equals the bytes written because ASCII uses one
        // byte per character; writing "12345" at 500 returns 505.
        return (e + c.Length);
    }

    /// <summary>
    /// Builds a one-element array holding a dictionary that nests a second dictionary carrying the
    /// view's priority as an integer, then stores the array in this dictionary under a fixed key.
    /// </summary>
    private void AddReferenceEntry ()
    {
        NamedObjectTable encryptionDictionary = new NamedObjectTable ();
        NamedObjectTable rootDictionary = new NamedObjectTable ();
        PdfArray keyCollection = new PdfArray ();
        
        encryptionDictionary.AddItem (ToKey (StringResolver.Decode (-75685825)), ToKey (StringResolver.Decode (-75924407)));
        
        int v = (int)pageView.GetPriority ();
        encryptionDictionary.AddItem (ToKey (StringResolver.Decode (-75685735)), new FixedValue ((long)v));
        
        encryptionDictionary.AddNamedItem (StringResolver.Decode (-75527449), ToKey (StringResolver.Decode (-75587904)));

        rootDictionary.AddItem (ToKey (StringResolver.Decode (-75924409)), ToKey (StringResolver.Decode (-75564811)));
        rootDictionary.AddNamedItem (StringResolver.Decode (-75527449), ToKey (StringResolver.Decode (-75581859)));
        
        rootDictionary.AddItem (ToKey (StringResolver.Decode (-75587904)), encryptionDictionary);
        
        keyCollection.AddItem (rootDictionary);
        
        SetKeyed (ToKey (StringResolver.Decode (-75759493)), keyCollection);
    }
    #endregion Event Handlers 
}

/*
 * Gives access to a document's two passwords, permission flags and key size through an
 * EncryptedSettings object created lazily on first use, and caches one PageView renderer for the
 * document. Every property goes through GetEditor, so even reading a value creates the settings.
 * Suspend detaches the settings, so HasEditor reports false and the next GetEditor builds new
 * ones; Resume restores the detached object. CreateCopy rebuilds this state for another document.
 * Static and instance factories also return new ConcreteHandle brushes.
 */
using System;
using System.Drawing;

internal sealed class ContentSource : DocumentPermissions
{
    /// <summary>
    /// Null until GetEditor first runs or while suspended; HasEditor inspects it without creating
    /// it.
    /// </summary>
    private EncryptedSettings editor;

    private PageView renderer;

    private Document2 document;

    /// <summary>
    /// Holds the settings detached by Suspend until Resume puts them back.
    /// </summary>
    private EncryptedSettings suspendedEditor;

    private bool suspended;

    /// <summary>
    /// The document must be non-null; it later seeds new settings and renderers.
    /// </summary>
    public ContentSource(Document2 a)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        document = a;
    }

    /// <summary>
    /// Maps to the primary password; Title maps to the secondary one.
    /// </summary>
    public string Text
    {
        get
        {
            return GetEditor().GetPasswordPrimary();
        }

        set
        {
            GetEditor().SetPasswordPrimary(value);
        }
    }

    public string Title
    {
        get
        {
            return GetEditor().GetPasswordSecondary();
        }

        set
        {
            GetEditor().SetPasswordSecondary(value);
        }
    }

    /// <summary>
    /// Each permission getter tests one flag of the protection level, and each setter sets or
    /// clears that flag while keeping all the others.
    /// </summary>
    public bool CanEditAnnotations
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.EditAnnotations) != 0;
        }

        set
        {
            if (value)
            {
                GetEditor().SetProtectionLevel(GetEditor().GetProtectionLevel() | EditFlags.EditAnnotations);
            }
            else
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() & ~EditFlags.EditAnnotations);
            }
        }
    }

    public bool CanEditContent
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.EditContent) != 0;
        }

        set
        {
            if (value)
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() | EditFlags.EditContent);
            }
            else
            {
                EncryptedSettings settings2 = GetEditor();
                settings2.SetProtectionLevel(settings2.GetProtectionLevel() & ~EditFlags.EditContent);
            }
        }
    }

    /// <summary>
    /// Reads only Print but writes Print and PrintHighQuality together: with only PrintHighQuality
    /// set the getter returns false, and assigning false then clears both.
    /// </summary>
    public bool CanCopyAnnotations
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.Print) != 0;
        }

        set
        {
            if (value)
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() | (EditFlags.Print | EditFlags.PrintHighQuality));
            }
            else
            {
                EncryptedSettings settings2 = GetEditor();
                settings2.SetProtectionLevel(settings2.GetProtectionLevel() & ~(EditFlags.Print | EditFlags.PrintHighQuality));
            }
        }
    }

    public bool CanCopyContent
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.CopyContent) != 0;
        }

        set
        {
            if (value)
            {
                GetEditor().SetProtectionLevel(GetEditor().GetProtectionLevel() | EditFlags.CopyContent);
            }
            else
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() & ~EditFlags.CopyContent);
            }
        }
    }

    public bool CanCopyAccessibility
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.AccessibilityCopyContent) != 0;
        }

        set
        {
            if (value)
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() | EditFlags.AccessibilityCopyContent);
            }
            else
            {
                EncryptedSettings settings2 = GetEditor();
                settings2.SetProtectionLevel(settings2.GetProtectionLevel() & ~EditFlags.AccessibilityCopyContent);
            }
        }
    }

    public bool CanFillFields
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.FillFields) != 0;
        }

        set
        {
            if (value)
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() | EditFlags.FillFields);
            }
            else
            {
                EncryptedSettings settings2 = GetEditor();
                settings2.SetProtectionLevel(settings2.GetProtectionLevel() & ~EditFlags.FillFields);
            }
        }
    }

    public bool CanAssembleDocument
    {
        get
        {
            return (GetEditor().GetProtectionLevel() & EditFlags.AssembleDocument) != 0;
        }

        set
        {
            if (value)
            {
                EncryptedSettings settings = GetEditor();
                settings.SetProtectionLevel(settings.GetProtectionLevel() | EditFlags.AssembleDocument);
            }
            else
            {
                EncryptedSettings settings2 = GetEditor();
                settings2.SetProtectionLevel(settings2.GetProtectionLevel() & ~EditFlags.AssembleDocument);
            }
        }
    }

    /// <summary>
    /// SetKeySize runs only when the value differs, so assigning the current key size leaves the
    /// settings untouched.
    /// </summary>
    public ContentType ContentType
    {
        get
        {
            return GetEditor().GetKeySize();
        }

        set
        {
            ContentType current = GetEditor().GetKeySize();
            ContentType requested = value;
            if (current != requested)
            {
                GetEditor().SetKeySize(value);
            }
        }
    }

    /// <summary>
    /// Never creates settings: returns false when none exist, otherwise whatever HasPasswords
    /// reports.
    /// </summary>
    internal bool HasEditor()
    {
        if (editor != null)
        {
            bool result = editor.HasPasswords();
            return result;
        }

        return false;
    }

    internal PageView GetRenderer()
    {
        return renderer;
    }

    internal EncryptedSettings GetEditor()
    {
        if (editor == null)
        {
            CreateEditor();
        }

        return editor;
    }

    /// <summary>
    /// Compared by reference; null is accepted and makes the next GetEditor create fresh settings.
    /// </summary>
    internal void SetEditor(EncryptedSettings a)
    {
        if ((object)editor != a)
        {
            editor = a;
        }
    }

    /// <summary>
    /// Settings are copied only when HasEditor is true, rebound to the new document through
    /// CloneWithContainer; otherwise the copy creates its own on first use. The renderer is copied
    /// through CloneForHost only if one exists.
    /// </summary>
    public DocumentPermissions CreateCopy(Document2 a)
    {
        ContentSource contentSource = new ContentSource(a);
        if (HasEditor())
        {
            contentSource.SetEditor(GetEditor().CloneWithContainer(a));
        }

        if (renderer != null)
        {
            contentSource.renderer = renderer.CloneForHost(a);
        }

        return contentSource;
    }

    /// <summary>
    /// These static factories and the instance methods below return a new ConcreteHandle on each
    /// call, passing the arguments on unchanged.
    /// </summary>
    public static ColorBrush CreateDefaultHandle()
    {
        return new ConcreteHandle();
    }

    public static ColorBrush CreateFromSource(ColorSource a)
    {
        return new ConcreteHandle(a);
    }

    public static ColorBrush CreateFromNames(string a, string b)
    {
        return new ConcreteHandle(a, b);
    }

    public ColorBrush CreateDefault()
    {
        return CreateDefaultHandle();
    }

    public ColorBrush CreateHandle(ColorSource a)
    {
        return CreateFromSource(a);
    }

    public ColorBrush CreateNamedHandle(string a, string b)
    {
        return CreateFromNames(a, b);
    }

    /// <summary>
    /// The page and model must be non-null on every call, but they only shape the first renderer:
    /// once one exists, later calls return it whatever page, rectangle or model is given.
    /// CreateSizedRenderer fills the same cache.
    /// </summary>
    public IMetadata CreateRenderer(PdfPage2 a, RectangleF b, DocumentModel c)
    {
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if (c == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if (renderer == null)
        {
            renderer = new PageView(document, c, a, b);
        }

        return renderer;
    }

    /// <summary>
    /// Builds from a size instead of a page and rectangle; a renderer already made by either method
    /// is returned as is.
    /// </summary>
    internal IMetadata CreateSizedRenderer(SizeF a, DocumentModel b)
    {
        if (b == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        if (renderer == null)
        {
            renderer = new PageView(document, b, a);
        }

        return renderer;
    }

    /// <summary>
    /// Repeated calls are ignored, so a second Suspend cannot overwrite the saved settings with
    /// null or with settings built in between.
    /// </summary>
    internal void Suspend()
    {
        if (!suspended)
        {
            suspendedEditor = editor;
            editor = null;
            suspended = true;
        }
    }

    /// <summary>
    /// Settings created by GetEditor while suspended are dropped in favour of the saved ones;
    /// without a prior Suspend nothing changes.
    /// </summary>
    internal void Resume()
    {
        if (suspended)
        {
            editor = suspendedEditor;
            suspended = false;
        }
    }

    private void CreateEditor()
    {
        editor = new EncryptedSettings(document);
    }
}

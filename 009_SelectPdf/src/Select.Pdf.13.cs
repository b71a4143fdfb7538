/*
 * Keeps a colour-space resource's two dictionaries in step with its typed state, and writes a
 * named reference to it when drawn. The constructor builds the resource dictionary, links it to a
 * caller-supplied colour dictionary through a reference entry, and sets the colour space to RGB.
 * After that, each setter writes, rewrites or removes one keyed entry, so the dictionaries mirror
 * the fields. The WriteTo overloads switch to the target colour space, let the subclass rebuild
 * through UpdateColorSpace, and write the name the page context assigns. ISource.Provide hands out
 * the resource dictionary as the object other structures point to.
 */
using System;
using System.Buffers;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO.Compression;
using System.Net.Http;
using System.Numerics;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Security.Cryptography;
using System.Text.Json;
using System.Web;
using System.Windows.Forms;
using Microsoft.Extensions.Logging;
using Microsoft.IO;
using Newtonsoft.Json;
/// <summary>
/// Subclasses supply UpdateColorSpace, which drawing calls whenever it has just changed the colour
/// space.
/// </summary>
internal abstract class ColorSpaceResource : CloneableNode, ISource
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DeviceColor renderingIntent;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool pendingState;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 resourceDictionary;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyBag3 colorDictionary;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MatrixTransform3 pageTree;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertySource sytarexProfile;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorSpace3 colorSpace;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PropertyHolderBase outputIntent;

    /// <summary>
    /// Called by WriteTo immediately after SetColorSpace has switched to a different colour space.
    /// </summary>
    internal abstract void UpdateColorSpace();

    internal ColorSpaceResource(PropertyBag3 fieldResources)
    {
        // Null is rejected before any state is built.
        if (fieldResources == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622452));
        }
        // The resource dictionary must exist first, because SetColorDictionary stores its
        // reference entry into it.
        resourceDictionary = new PropertyBag3();
        resourceDictionary[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75622437));
        resourceDictionary[StringResolver.Decode(-75622443)] = new NumericValue(2);
        SetColorDictionary(fieldResources);
        // SetColorSpace writes the name entry whenever the dictionary lacks it, so a fresh colour
        // dictionary always gets one even if the field already matches.
        SetColorSpace(ColorSpace3.RGB);
    }

    public DeviceColor GetRenderingIntent()
    {
        return renderingIntent;
    }

    public void SetRenderingIntent(DeviceColor value)
    {
        renderingIntent = value;
        PropertyBag3 val = GetColorDictionary();
        // An empty colour removes the entry instead of writing empty components.
        if (value == DeviceColor.GetEmpty())
        {
            val.Remove(StringResolver.Decode(-75622405));
        }
        else
        {
            // Components are computed for the colour space current at this moment; a later
            // SetColorSpace does not recompute this entry.
            val[StringResolver.Decode(-75622405)] = value.ToComponents(GetColorSpace());
        }
    }

    public bool ReadBooleanFlag()
    {
        bool result = ((object)GetColorDictionary().GetValue(StringResolver.Decode(-75622520)) as AnnotationItem)?.IsHidden() ?? false;
        return result;
    }

    public void WriteBooleanFlag(bool value)
    {
        PropertyBag3 val = GetColorDictionary();
        AnnotationItem val2 = (object)val.GetValue(StringResolver.Decode(-75622520)) as AnnotationItem;
        // An existing item is updated in place, so anything else holding it sees the change;
        // otherwise a new item is created and stored.
        if (val2 == null)
        {
            val2 = new AnnotationItem(value);
            val[StringResolver.Decode(-75622520)] = val2;
        }
        else
        {
            val2.SetHidden(value);
        }
    }

    internal PropertyHolderBase GetOutputIntent()
    {
        return outputIntent;
    }

    internal void SetOutputIntent(PropertyHolderBase value)
    {
        outputIntent = value;
        // A non-null holder is stored as a reference wrapper; null removes the entry entirely.
        if (value != null)
        {
            GetColorDictionary()[StringResolver.Decode(-75622504)] = new ValueReference((ISource)outputIntent);
        }
        else
        {
            GetColorDictionary().Remove(StringResolver.Decode(-75622504));
        }
    }

    internal ObjectArray2 GetComponentArray()
    {
        ObjectArray2 result = (object)GetColorDictionary().GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
        return result;
    }

    internal void SetComponentArray(ObjectArray2 value)
    {
        PropertyBag3 val = GetColorDictionary();
        if (value == null)
        {
            // Null removes the key rather than storing a null value.
            val.Remove(StringResolver.Decode(-75622485));
        }
        else
        {
            val[StringResolver.Decode(-75622485)] = value;
        }
    }

    internal ColorSpace3 GetColorSpace()
    {
        return colorSpace;
    }

    internal void SetColorSpace(ColorSpace3 value)
    {
        PdfObject2 val = GetColorDictionary().GetValue(StringResolver.Decode(-75522340));
        // The name is rewritten when the value changes or the entry is missing. For example,
        // setting CMYK while the field is RGB renames the existing entry, while setting RGB again
        // with the entry present does nothing.
        if (value != colorSpace || val == null)
        {
            colorSpace = value;
            string text = GetColorSpaceName(value);
            if (val != null)
            {
                // An existing PdfName is renamed in place, which keeps its identity; an object of
                // any other type under the key is replaced with a new PdfName.
                if (val is PdfName)
                {
                    ((PdfName)val).SetName(text);
                }
                else
                {
                    GetColorDictionary()[StringResolver.Decode(-75522340)] = new PdfName(text);
                }
            }
            else
            {
                GetColorDictionary()[StringResolver.Decode(-75522340)] = new PdfName(text);
            }
        }
    }

    internal bool HasChanges()
    {
        return pendingState;
    }

    internal void SetPendingState(bool value)
    {
        pendingState = value;
    }

    internal PropertyBag3 EnsureResourceDictionary()
    {
        // Creates a new dictionary if SetResourceDictionary left the field null.
        if (resourceDictionary == null)
        {
            resourceDictionary = new PropertyBag3();
        }
        return resourceDictionary;
    }

    internal PropertyBag3 GetColorDictionary()
    {
        return colorDictionary;
    }

    internal void SetColorDictionary(PropertyBag3 value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622490));
        }
        // Passing the same instance again skips rewriting the reference entry.
        if (!ReferenceEquals(value, colorDictionary))
        {
            colorDictionary = value;
            EnsureResourceDictionary()[StringResolver.Decode(-75622490)] = new ValueReference((PdfObject2)colorDictionary);
        }
    }

    internal MatrixTransform3 GetPageTree()
    {
        return pageTree;
    }

    internal void SetPageTree(MatrixTransform3 value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75501347));
        }
        if (!ReferenceEquals(value, pageTree))
        {
            pageTree = value.DeepClone();
            // The clone's matrix elements are stored as a plain array in the resource dictionary.
            ObjectArray2 value2 = new ObjectArray2(pageTree.GetMatrix().Elements);
            resourceDictionary[StringResolver.Decode(-75501347)] = value2;
        }
    }

    internal PropertySource GetSytarexProfile()
    {
        return sytarexProfile;
    }

    internal void SetSytarexProfile(PropertySource value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622480));
        }
        if (!ReferenceEquals(value, sytarexProfile))
        {
            sytarexProfile = value;
            // The object the profile source provides is stored directly, not wrapped in a
            // reference.
            resourceDictionary[StringResolver.Decode(-75622588)] = ((ISource)sytarexProfile).Provide();
        }
    }

    internal override bool WriteTo(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory contextFactory, bool flag, ColorSpace3 targetColorSpace)
    {
        bool result = false;
        // When the owner is this resource itself, nothing is written and false is returned.
        if (!ReferenceEquals(owner, this))
        {
            if (GetColorSpace() != targetColorSpace)
            {
                // SetColorSpace runs before UpdateColorSpace so the subclass sees the new value;
                // the colour space stays switched after the call.
                SetColorSpace(targetColorSpace);
                UpdateColorSpace();
            }
            writer.WriteStringFlag(StringResolver.Decode(-75622437), pendingState);
            // A context is obtained from the factory on every call, and it supplies the name this
            // resource is written under.
            PdfName name = contextFactory.Invoke().GetResourceName(this);
            writer.WriteArrayWithName(null, name, pendingState);
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Follows the same steps as the five-argument overload above.
    /// </summary>
    internal override bool WriteTo(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory contextFactory, bool flag, ColorSpace3 targetColorSpace, bool option)
    {
        bool result = false;
        if (!ReferenceEquals(owner, this))
        {
            if (GetColorSpace() != targetColorSpace)
            {
                SetColorSpace(targetColorSpace);
                UpdateColorSpace();
            }
            writer.WriteStringFlag(StringResolver.Decode(-75622437), pendingState);
            PdfName name = contextFactory.Invoke().GetResourceName(this);
            writer.WriteArrayWithName(null, name, pendingState);
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Follows the same steps as the five-argument overload above.
    /// </summary>
    internal override bool WriteTo(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory contextFactory, bool flag, ColorSpace3 targetColorSpace, bool option, bool option2)
    {
        bool result = false;
        if (!ReferenceEquals(owner, this))
        {
            if (GetColorSpace() != targetColorSpace)
            {
                SetColorSpace(targetColorSpace);
                UpdateColorSpace();
            }
            writer.WriteStringFlag(StringResolver.Decode(-75622437), pendingState);
            PdfName name = contextFactory.Invoke().GetResourceName(this);
            writer.WriteArrayWithName(null, name, pendingState);
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Follows the same steps as the five-argument overload above.
    /// </summary>
    internal override bool WriteTo(CloneableNode owner, PdfContentWriter writer, PageCanvas.ContextFactory contextFactory, bool flag, ColorSpace3 targetColorSpace, bool option, bool option2, bool option3)
    {
        bool result = false;
        if (!ReferenceEquals(owner, this))
        {
            if (GetColorSpace() != targetColorSpace)
            {
                SetColorSpace(targetColorSpace);
                UpdateColorSpace();
            }
            writer.WriteStringFlag(StringResolver.Decode(-75622437), pendingState);
            PdfName name = contextFactory.Invoke().GetResourceName(this);
            writer.WriteArrayWithName(null, name, pendingState);
            result = true;
        }
        return result;
    }

    internal override void WriteTo(PdfContentWriter writer)
    {
    }

    /// <summary>
    /// Maps the three supported colour spaces to their names; any other value throws
    /// ArgumentException with the value appended to the message.
    /// </summary>
    internal static string GetColorSpaceName(ColorSpace3 value)
    {
        switch (value)
        {
            case ColorSpace3.RGB:
                return StringResolver.Decode(-75501072);
            case ColorSpace3.CMYK:
                return StringResolver.Decode(-75501238);
            case ColorSpace3.GrayScale:
                return StringResolver.Decode(-75501138);
            default:
                throw new ArgumentException(StringResolver.Decode(-75622706) + value, StringResolver.Decode(-75622572));
        }
    }

    internal void SetResourceDictionary(PropertyBag3 value)
    {
        // Replaces the dictionary as given; null is accepted, and EnsureResourceDictionary creates
        // a new one on its next call.
        resourceDictionary = value;
    }

    protected void CopyBooleanFlagTo(ColorSpaceResource value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622557));
        }
        // Only the boolean is copied, into a new AnnotationItem, so the two resources do not share
        // one item; nothing is written when the source has no item.
        AnnotationItem val = (object)GetColorDictionary().GetValue(StringResolver.Decode(-75622520)) as AnnotationItem;
        if (val != null)
        {
            value.GetColorDictionary()[StringResolver.Decode(-75622520)] = new AnnotationItem(val.IsHidden());
        }
    }

    protected void ApplyRenderingIntentTo(ColorSpaceResource value)
    {
        DeviceColor val = GetRenderingIntent();
        // An empty colour is not copied, which leaves the target's colour entry as it was.
        if (!val.IsEmpty())
        {
            value.SetRenderingIntent(val);
        }
    }

    PdfObject2 ISource.Provide()
    {
        // Returns the live dictionary itself, so later setter calls show up in whatever already
        // holds it.
        return resourceDictionary;
    }
}

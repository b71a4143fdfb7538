/*
 * Holds image sources for a document and accepts a file path, a stream, a System.Drawing Image or
 * an existing source. Every Add overload funnels into Add(ImageSource): paths are loaded into an
 * Image, Images are wrapped into a SourceWrapper by ImageSourceFactory, and the wrapper is
 * appended. A wrapper equal to one already in the list shares that entry's inner object. A new one
 * gets its inner object from Owner().uue() and is registered with the tracker, so Owner must be
 * set before new images are added. Lookup, removal and insertion cast to PdfObject and hand off to
 * the base list.
 */
using System;
using System.IO;
using System.Drawing;

///-------------------------------------------------------------------------------------------------
/// <summary>
/// Represents a strongly typed collection of <see cref="ImageSource"/> objects. 
/// </summary>
///-------------------------------------------------------------------------------------------------

[Serializable()]
internal sealed class ImageCollection : NotifyingList, fjd, System.Collections.ICollection, System.Collections.IEnumerable
{
    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets or sets the image at the given zero-based index. </summary>
    ///-------------------------------------------------------------------------------------------------

    [System.Runtime.CompilerServices.IndexerName("Item")]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ImageSource this[int index]
    {
        // The getter casts the stored item, so a non-ImageSource entry throws
        // InvalidCastException. The setter goes through the ImageFrameCollection indexer, and a
        // value that is not a PdfObject is passed on as null.
        get { return (ImageSource)(object)base[index]; }
        set { ((ImageFrameCollection)this)[index] = value as PdfObject; }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Adds an image loaded from a file.  </summary>
    ///-------------------------------------------------------------------------------------------------

    public ImageSource Add(string filePath)
    {
        // Null and empty paths are rejected with different messages before any loading is
        // attempted; whitespace-only paths pass this check.
        if (filePath == null)
        {
            throw new Exception(StringResolver.Decode(-75903044));
        }
        if (filePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75903150));
        }

        Image image = DrawingHelpers.LoadImageFromFile(filePath);
        return Add(image);
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Adds an image loaded from a stream.  </summary>
    ///
    /// <exception cref="Exception">   Thrown when the parameter 
    ///                                <see cref="System.IO.Stream"/> is null. </exception>
    ///-------------------------------------------------------------------------------------------------

    public ImageSource Add(Stream stream)
    {
        if (stream == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // The decoded Image is passed to Add(Image), which wraps and appends it.
        return Add(Image.FromStream(stream));
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Adds an image.  </summary>
    ///
    /// <exception cref="Exception">   Thrown when the parameter
    ///                                <see cref="Image"/> is null. </exception>
    ///-------------------------------------------------------------------------------------------------

    public ImageSource Add(Image image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // If the factory result is not a SourceWrapper, CreateSource yields null and
        // Add(ImageSource) rejects it, so nothing is added.
        SourceWrapper source = CreateSource(image);
        Add((ImageSource)source);
        return source;
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>
    /// Adds an object at the end of the collection.
    /// </summary>
    ///
    /// <param name="image">
    ///     An object, the object can not be null.
    /// </param>
    ///
    /// <returns>   The added object. </returns>
    ///-------------------------------------------------------------------------------------------------

    public ImageSource Add(ImageSource image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Only SourceWrapper instances can be stored, because the inner object is set through
        // SetInnerVp.
        SourceWrapper p = image as SourceWrapper;
        if (p == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // IndexOf decides between sharing and creating. A match reuses the existing entry's inner
        // object, so the same image can appear twice in the list while only one inner object is
        // registered.
        int index = IndexOf(image);

        if (index != -1)
        {
            SourceWrapper temp = this[index] as SourceWrapper;
            p.SetInnerVp(temp.GetInnerVp());

            InnerList.Add(p);
        }
        else
        {       
            // Owner is needed only on this path, so a duplicate can be added without an owner but
            // a first image cannot.
            if (Owner() == null)
            {
                throw new Exception(StringResolver.Decode(-75901179));
            }

            p.SetInnerVp(Owner().uue());
            InnerList.Add(p);
            // The new inner object is registered with the tracker only here, for the first copy of
            // an image.
            CreateTracker().AddItem((PdfObject)p.GetInnerVp());
        }

        return p;
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>
    /// Adds all elements of an array to the end of the collection.
    /// </summary>
    ///
    /// <param name="values">   An array whose elements should be added to the end of the collection.
    ///                         The array itself can not be null. </param>
    ///-------------------------------------------------------------------------------------------------

    public void AddRange(ImageSource[] values)
    {
        if (values == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Elements are added in order. A null element throws partway through, and the earlier ones
        // stay added.
        for (int i = 0, count = values.Length; i < count; i++)
        {
            Add(values[i]);
        }
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Gets a value indicating whether the
    /// <see cref="ImageSource"/> is contained in the collection.  </summary>
    ///
    /// <exception cref="Exception">   Thrown when the parameter is null. </exception>
    ///
    /// <param name="value">    The <see cref="ImageSource"/> object to locate
    ///                         in the collection. The object can not be null. </param>
    ///
    /// <returns>
    /// true if the <see cref="ImageSource"/> is found in the collection; otherwise, false.
    /// </returns>
    ///-------------------------------------------------------------------------------------------------

    public bool Contains(ImageSource value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Null throws rather than returning false; a value that is not a PdfObject is passed to
        // ContainsItem as null.
        return base.ContainsItem(value as PdfObject);
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Searches for the specified <see cref="ImageSource"/> and returns the 0-based
    /// index of the first occurrence within the collection.   </summary>
    ///
    /// <exception cref="Exception">   Thrown when the parameter is null.  </exception>
    ///
    /// <param name="value">    The <see cref="ImageSource"/> object to locate in the collection.
    ///                         The object can not be null. </param>
    ///
    /// <returns>
    /// The zero-based index of the first occurrence of value within the collection,
    /// if found; otherwise, -1.
    /// </returns>
    ///-------------------------------------------------------------------------------------------------

    public int IndexOf(ImageSource value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Returns the base IndexOfItem result, which is -1 when the value is absent; Add relies on
        // that to choose between sharing and creating.
        return IndexOfItem(value as PdfObject);
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Removes the first occurrence of a specific object from the collection. </summary>
    ///
    /// <exception cref="Exception">   Thrown when the parameter is null.  </exception>
    ///
    /// <param name="value">    The <see cref="ImageSource"/> object to remove from the collection. </param>
    ///-------------------------------------------------------------------------------------------------

    public void Remove(ImageSource value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // Null throws; any other value goes to RemoveItem after the PdfObject cast.
        base.RemoveItem(value as PdfObject);
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Inserts an <see cref="ImageSource"/> at a specific index. </summary>
    ///
    /// <param name="index">    Index of where the item should be inserted. </param>
    /// <param name="image">    Item to be inserted. </param>
    ///-------------------------------------------------------------------------------------------------

    public void Insert(int index, ImageSource image)
    {
        // Unlike Add, there is no null check and no inner object assignment here. A value that is
        // not a SourceWrapper is inserted as null.
        SourceWrapper source = image as SourceWrapper;
        InsertItem(index, (PdfObject)source);
    }

    ///-------------------------------------------------------------------------------------------------
    /// <summary>   Returns an enumerator that can iterate through the
    ///             <see cref="ImageSource"/> collection.   </summary>
    ///
    /// <returns>   An enumerator that can iterate through the collection. </returns>
    ///-------------------------------------------------------------------------------------------------

    public ItemCursor GetTypedEnumerator2()
    {
        // This method and the fjd member both return a new ItemCursor over this collection.
        return new ItemCursor(this);
    }

    private SourceWrapper CreateSource(Image image)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // The factory result is narrowed with as, so any result type other than SourceWrapper
        // becomes null.
        return ImageSourceFactory.FromImage(image) as SourceWrapper;
    }

    /// <summary>
    /// Returns an enumerator that can iterate through the collection.  
    /// </summary>
    /// 
    /// <returns><B>
    /// An IEnumerator</B> that can be used to iterate through the collection.
    /// </returns>
    System.Collections.IEnumerator fjd.__n7b75b63a36aba63b19f2756c()
    {
        // Same cursor as GetTypedEnumerator2, exposed through the fjd interface.
        return new ItemCursor(this);
    }
}

/*
 * Keeps an owner, terms and a details array for a rights dictionary, and turns them into
 * dictionary entries only when the dictionary is serialized.
 */
using System;

internal sealed class RightsMetadataNode : NamedObjectTable
{
    private string _owner;
    private string _terms;
    private PdfArray _details;

    public string Owner3()
    {
        return this._owner;
    }

    public void SetOwner(string owner)
    {
        if (this._owner != owner)
        {
            this._owner = owner;
        }
    }

    public string Terms()
    {
        return this._terms;
    }

    public void SetTerms(string terms)
    {
        if (this._terms != terms)
        {
            this._terms = terms;
        }
    }

    public PdfArray Details()
    {
        return this._details;
    }

    public void SetDetails(PdfArray details)
    {
        if (this._details != details)
        {
            this._details = details;
        }
    }

    /// <summary>
    /// Every call rewrites the type, subtype, owner, terms and details entries from the current
    /// fields before the base class serializes the dictionary, so the latest setter values are the
    /// ones written. A null writer, or null details, raises an exception before base.WriteTo runs.
    /// </summary>
    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }

        SetTypeEntry();
        SetSubtypeEntry();
        SetOwnerEntry(Owner3());
        SetTermsEntry(Terms());
        SetDetailsEntry(Details());
        base.WriteTo(writer);
    }

    private void SetTypeEntry()
    {
        ObjectUri name = new ObjectUri(StringResolver.Decode(-75596960));
        SetNamed(StringResolver.Decode(-75527449), name);
    }

    private void SetSubtypeEntry()
    {
        ObjectUri name = new ObjectUri(StringResolver.Decode(-75528626));
        SetNamed(StringResolver.Decode(-75527467), name);
    }

    /// <summary>
    /// Owner and terms are stored as ObjectUri values, not as strings.
    /// </summary>
    private void SetTermsEntry(string terms)
    {
        ObjectUri name = new ObjectUri(terms);
        SetNamed(StringResolver.Decode(-75528045), name);
    }

    private void SetOwnerEntry(string owner)
    {
        ObjectUri name = new ObjectUri(owner);
        SetNamed(StringResolver.Decode(-75528016), name);
    }

    private void SetDetailsEntry(PdfArray details)
    {
        if (details == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        SetNamed(StringResolver.Decode(-75518283), details);
    }
}

/*
 * Builds a data source from the session entries added through AddEntry. Build turns each entry, in
 * insertion order, into an encodable element, gathers them into one sequence, and wraps it with
 * the tag and the options set through SetOptions in an ElementBuilder. That builder then sits
 * inside a single-source provider and a raw data source. SetOptions must be called before Build
 * for the options to take effect.
 */
using System;
using System.Collections;

// builds a data source from a chain of session entries
internal sealed partial class ChainBuilder
{
    #region Private members

    private TaggedObject tag;
    private ExpressionTable options;
    /// <summary>
    /// Entries are kept in the order they were added, and that order becomes the order of elements
    /// in the built sequence.
    /// </summary>
    private IList entries = new ArrayList();

    #endregion

    #region Constructors

    // constructor
    public ChainBuilder()
    {
    }

    #endregion

    #region Methods

    // adds a session entry to the chain
    internal void AddEntry(SecureSession session)
    {
        // Each entry is created with null options of its own. Only the builder-level options reach
        // the ElementBuilder.
        this.entries.Add(new ChainEntry(session, null));
    }

    // sets the options used when building
    internal void SetOptions(ExpressionTable options)
    {
        this.options = options;
    }

    // builds the data source from all entries
    private RawDataSource Build(ObjectIdentifier identifier, FlaggedKey key, Record[] records, int count)
    {
        ElementList4 items = new ElementList4(Array.Empty<DerEncodableBase>());
        foreach (ChainEntry entry in this.entries)
        {
            try
            {
                // ToEncodable is called here, so a failing entry stops the whole build.
                items.AddRange(new DerEncodableBase[] { entry.ToEncodable() });
            }
            catch (Exception)
            {
                // The original exception is dropped and replaced by a general one with a fixed
                // decoded message, so its type and details are lost.
                throw new Exception(StringResolver.Decode(-75934454));
            }
        }

        return new RawDataSource(new SingleSourceProvider(new ElementBuilder(this.tag, new ElementCollection2(items), this.options)));
    }

    // builds the data source
    internal RawDataSource Build()
    {
        return this.Build(null, null, null, 0);
    }

    #endregion

    // one entry of the chain
    private sealed partial class ChainEntry
    {
        private SecureSession session;
        private ExpressionTable options;

        // constructor
        internal ChainEntry(SecureSession session, ExpressionTable options)
        {
            this.session = session;
            this.options = options;
        }
    }
}

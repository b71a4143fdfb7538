/// <summary>
/// Read-only collection of recipients.
/// </summary>
internal sealed class RecipientCollection : BaseBinding
{
    #region Fields

    private readonly Recipient[] m_recipients;

    #endregion

    #region Constructors

    public RecipientCollection(Recipient[] recipients)
    {
        // The array is cloned so that later changes to the caller's array do not affect this
        // collection, while the recipient objects themselves are shared; a null array throws
        // NullReferenceException.
        m_recipients = (Recipient[])recipients.Clone();
    }

    public RecipientCollection(Recipient recipient)
    {
        // The single recipient is stored as given, even if it is null.
        m_recipients = new Recipient[] { recipient };
    }

    #endregion

    #region Properties

    public Recipient this[int index]
    {
        get
        {
            // An index outside 0 to length minus one throws IndexOutOfRangeException from the
            // array.
            return m_recipients[index];
        }
    }

    #endregion

    #region Methods

    public Recipient GetRecipient(int index)
    {
        return this[index];
    }

    public int GetSize()
    {
        return m_recipients.Length;
    }

    /// <summary>
    /// Returns the same value as GetSize.
    /// </summary>
    public int GetLength()
    {
        return m_recipients.Length;
    }

    public bool IsEmpty()
    {
        return m_recipients.Length == 0;
    }

    #endregion
}

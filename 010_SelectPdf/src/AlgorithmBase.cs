/*
 * Holds an algorithm name, checked against a fixed six-entry table, together with a secret key.
 * The key is either passed in directly or derived by looking up a certificate identifier. Both
 * constructors reject null arguments and validate the name before storing anything, so a
 * constructed instance always has a name and a key. Equality is decided by the key together with
 * the base class's own check. CreateSession builds a Session from the identifier when one was
 * given, otherwise from the key.
 */
using System;

/// <summary>
/// Base class for keys that carry an algorithm name and a secret key value.
/// </summary>
internal abstract class AlgorithmBase : AlgorithmCore
{
    #region Fields

    private readonly string m_algorithmName;
    private readonly SecretKey m_key;
    private readonly ObjectIdentifier2 m_certificateId;

    /// <summary>
    /// The names a caller may use; ValidateAlgorithmName rejects any name not found here by exact,
    /// case-sensitive match.
    /// </summary>
    private static readonly string[] m_algorithmNames = new string[]
    {
        StringTable.qdu(-1703153061),
        StringTable.qdu(-1703237541),
        StringTable.qdu(-1703236626),
        StringTable.qdu(-1703154313),
        StringTable.qdu(-1703197854),
        StringTable.qdu(-1703154429)
    };

    #endregion

    #region Constructors

    protected AlgorithmBase(string algorithmName, bool isPrivate, SecretKey key)
        : base(isPrivate)
    {
        if (algorithmName == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154341));
        if (key == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154352));
        m_algorithmName = ValidateAlgorithmName(algorithmName);
        m_key = key;
    }

    protected AlgorithmBase(string algorithmName, bool isPrivate, ObjectIdentifier2 certificateId)
        : base(isPrivate)
    {
        if (algorithmName == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154323));
        if (certificateId == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154310));
        m_algorithmName = ValidateAlgorithmName(algorithmName);
        // The key is derived before anything else is assigned from the identifier, so a failed
        // lookup in CreateKeyFromCertificate throws out of the constructor.
        m_key = CreateKeyFromCertificate(certificateId);
        m_certificateId = certificateId;
    }

    #endregion

    #region Methods

    /// <summary>
    /// Gets the algorithm name.
    /// </summary>
    public string GetAlgorithmName()
    {
        return m_algorithmName;
    }

    /// <summary>
    /// Gets the key value.
    /// </summary>
    public SecretKey GetKeyValue()
    {
        return m_key;
    }

    /// <summary>
    /// Gets the identifier the key was created from.
    /// </summary>
    public ObjectIdentifier2 GetCertificate()
    {
        return m_certificateId;
    }

    public override bool Equals(object obj)
    {
        if (obj == this)
            return true;
        AlgorithmBase other = obj as AlgorithmBase;
        if (other == null)
            return false;
        // Instances of different subclasses can compare equal here, because only the key and the
        // base check are compared, not the runtime type.
        return IsSameKey(other);
    }

    protected bool IsSameKey(AlgorithmBase other)
    {
        if (!m_key.Equals(other.m_key))
            return false;
        // The keys must match first; adbd from the base class then decides the rest.
        return adbd(other);
    }

    public override int GetHashCode()
    {
        return m_key.GetHashCode() ^ base.GetHashCode();
    }

    internal Session CreateSession(RandomSource2 random)
    {
        // Instances built from an identifier always get an identifier-based session, even though
        // they also hold the derived key.
        if (m_certificateId != null)
            return new Session(m_certificateId, random);
        return new Session(m_key, random);
    }

    internal static string ValidateAlgorithmName(string algorithmName)
    {
        string result = ListFactory.gjs(algorithmName);
        // The argument as passed is what gets checked against the table, while the value returned
        // is whatever gjs produced from it.
        if (Array.IndexOf<string>(m_algorithmNames, algorithmName, 0, m_algorithmNames.Length) < 0)
            throw new ArgumentException(StringTable.qdu(-1703154401) + algorithmName, StringTable.qdu(-1703154376));
        return result;
    }

    internal static SecretKey CreateKeyFromCertificate(ObjectIdentifier2 certificateId)
    {
        if (certificateId == null)
            throw new ArgumentNullException(StringTable.qdu(-1703154379));
        CertificateData data = CertificateHelper.ztj(certificateId);
        // A null lookup result is reported as an argument error rather than turned into a null
        // key.
        if (data == null)
            throw new ArgumentException(StringTable.qdu(-1703154494), StringTable.qdu(-1703154448));
        return new SecretKey(data);
    }

    #endregion
}

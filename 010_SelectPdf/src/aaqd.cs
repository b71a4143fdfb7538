/*
 * Defines two value holders that check their arguments. ComparablePair takes two non-null
 * endpoints whose hjp() values are equal and keeps them in order. LimitedRange is a Constraint
 * built with false and either a SimpleKey or an ObjectIdentifier2. It keeps a BigNumber only after
 * checking it against jjw() and against the first value of the base's trz().
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;

/// <summary>
/// Holds a pair of endpoints that share the same kind.
/// </summary>
internal sealed class ComparablePair
    : CipherParameter
{
    /// <summary>
    /// Initializes a new instance of <see cref="ComparablePair"/>
    /// class.
    /// </summary>
    /// <param name="owner">
    /// The first endpoint.
    /// </param>
    /// <param name="repoint">
    /// The second endpoint.
    /// </param>
    public ComparablePair(
        Endpoint owner,
        Endpoint repoint)
    {
        // The checks run in order: null first endpoint, null second endpoint, then the hjp()
        // match. Each failure throws before any field is set.
        if (owner == null)
            throw new ArgumentNullException(StringTable.qdu(-1703176771));
        if (repoint == null)
            throw new ArgumentNullException(StringTable.qdu(-1703176886));
        if (!owner.hjp().Equals(
            repoint.hjp()))
            throw new ArgumentException(StringTable.qdu(-1703177869));
        this.first = owner;
        this.second = repoint;
    }
    /// <summary>
    /// Gets the first endpoint.
    /// </summary>
    public Endpoint GetFirst()
    {
        return this.first;
    }
    /// <summary>
    /// Gets the second endpoint.
    /// </summary>
    public Endpoint GetSecond()
    {
        return this.second;
    }
    #region Fields
    private readonly Endpoint first;
    private readonly Endpoint second;
    #endregion
}
/// <summary>
/// Constraint bound to a source number.
/// </summary>
internal sealed class LimitedRange
    : Constraint
{
    #region Constructors
    /// <summary>
    /// Initializes a new instance of <see cref="LimitedRange"/>
    /// class.
    /// </summary>
    /// 
    /// <param name="register">
    /// The source number.
    /// </param>
    public LimitedRange(BigNumber register, SimpleKey tag)
        : base(false, tag)
    {
        // The base constructor has already run, so trz() is available here. The number is rejected
        // when jjw() is below 1 or when jjn against trz().GetFirst() returns 0 or more; the second
        // ArgumentException argument is the parameter name.
        if (register.jjw() < 1 ||
            register.jjn(this.trz().GetFirst()) >= 0)
            throw new ArgumentException(
                StringTable.qdu(-1703177476),
                StringTable.qdu(-1703177580));
        // source is assigned only after the check passes, so a constructed instance never holds a
        // rejected number.
        this.source = register;
    }
    /// <summary>
    /// Initializes a new instance of <see cref="LimitedRange"/>
    /// class.
    /// </summary>
    /// 
    /// <param name="register">
    /// The source number.
    /// </param>
    /// 
    /// <param name="repoint">
    /// The identifier of the constraint.
    /// </param>
    public LimitedRange(BigNumber register, ObjectIdentifier2 repoint)
        : base(false, repoint)
    {
        // Runs the same check as the SimpleKey constructor; only the parameter-name string
        // differs.
        if (register.jjw() < 1 ||
            register.jjn(this.trz().GetFirst()) >= 0)
            throw new ArgumentException(
                StringTable.qdu(-1703177476),
                StringTable.qdu(-1703177567));
        this.source = register;
    }
    #endregion

    #region Properties

    /// <summary>
    /// The source number.
    /// </summary>
    public BigNumber GetSource()
    {
        return this.source;
    }
    #endregion
    #region Fields
    private readonly BigNumber source;
    #endregion
}

/*
 * Holds a name-to-value role map that the constructor builds once from a reader and a resource
 * key, plus a flag that callers set to mark the instance as used. The map comes from aaqm.
 * CollectRoleMap fills a fresh map through aaqq, and GetRoleObject pulls a list out of a value
 * that is either a list itself or a dictionary holding one.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;
using System.Linq;

/// <summary>
/// Manages a set of named role entries read from a source.
/// </summary>
public sealed partial class MetadataLoader
{
    #region Fields
    /// <summary>
    /// The source from which data is read.
    /// </summary>
    private AnalysisHost reader;

    /// <summary>
    /// A resource key.
    /// </summary>
    private AttributeKey resourceKey;

    /// <summary>
    /// Set of role entries by name.
    /// </summary>
    private IDictionary<string, Value> roles = 
        new InsertionOrderDictionary<string, Value>();

    /// <summary>
    /// Indicates that this instance has already been used.
    /// </summary>
    private bool used = false;
    #endregion

    #region Constructors

    /// <summary>
    /// Initializes a new instance of <see cref="MetadataLoader"/> class.
    /// </summary>
    /// <param name="reader">
    /// <see cref="AnalysisHost"/> instance from which current instance
    /// reads data.
    /// </param>
    /// <param name="resReg">
    /// A resource key.
    /// </param>
    public MetadataLoader(AnalysisHost reader, AttributeKey resReg)
    {
        // Both fields are assigned before aaqm runs, so that call can see them; its result
        // replaces the empty map made by the field initializer.
        this.resourceKey = resReg;
        this.reader = reader;
        this.roles = this.aaqm();
    }
    #endregion

    #region Properties

    /// <summary>
    /// True if this instance is already used.
    /// So it must not be reused any more.
    /// </summary>
    public bool IsLoaded()
    {
        return this.used;
    }

    public void MarkLoaded()
    {
        // The flag only goes one way: no member of this class sets it back to false.
        this.used = true;
    }
    #endregion

    #region Miscellaneous methods
    /// <summary>
    /// Collects role entries from the given dictionary.
    /// </summary>
    private IDictionary<string, Value> CollectRoleMap(AttributeSet structTreeRoot)
    {
        IDictionary<string, Value> roleMap =
            new InsertionOrderDictionary<string, Value>();
        // A null root yields an empty map rather than null.
        if (structTreeRoot != null)
            this.aaqq(structTreeRoot, roleMap, null);
        return roleMap;
    }

    /// <summary>
    /// Gets the list held by the given object.
    /// </summary>
    /// <param name="obj">
    /// Either a list or a dictionary holding one.
    /// </param>
    private NodeList GetRoleObject(Value obj)
    {
        if (obj == null)
            return null;
        // A value for which adqt() is true is returned as a list. One for which adqu() is true is
        // read as a dictionary, and its aepk entry is returned, which may itself be null. Anything
        // else gives null.
        if (obj.adqt())
        {
            return (NodeList)obj;
        }
        if (obj.adqu())
        {
            NodeList s = ((AttributeSet)obj).
                aags(AttributeKey.aepk);
            return s;
        }
        return null;
    }
    #endregion
}

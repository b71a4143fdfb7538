/*
 * Reads one payload from a ByteSource when constructed and keeps it as the root Proxy, rejecting
 * any other kind of payload with an IOException.
 */
using System.IO;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;
using System.Linq;

/// <summary>
/// Binding whose source payload must be a proxy.
/// </summary>
internal sealed class TypedBinding
    : BaseBinding
{
    /// <summary>
    /// Initializes a new instance of <see cref="TypedBinding"/>
    /// class.
    /// </summary>
    /// <param name="reader">
    /// <see cref="ByteSource"/> instance from which current
    /// instance will read data.
    /// </param>
    public TypedBinding(
        ByteSource reader)
    {
        Payload a = reader.ljo();
        // A null payload also fails the is check, and it adds nothing to the message text.
        if (!((a) is Proxy))
            throw new IOException(StringTable.qdu(-1703238249) + a);
        this.root = (Proxy)a;
    }
    #region Fields
    /// <summary>
    /// The top level proxy.
    /// </summary>
    private readonly Proxy root;
    #endregion
}

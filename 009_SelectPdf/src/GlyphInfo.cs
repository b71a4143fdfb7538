/*
 * Holds one substitution entry: a character, a glyph index and a byte array, each read and
 * replaced through a pair of same-named get and set methods. The two constructors fill different
 * fields. The one that takes an int code stores that code as the glyph index and leaves the
 * character at its default of '\0'. The byte array is stored as given, without checks or copying.
 */
using System;

/// <summary>
/// Represents a font character substitution entry by glyph id.
/// </summary>
internal sealed class GlyphInfo
{
    /// <summary>
    /// Stays '\0' after the two-argument constructor until Code(char) sets it.
    /// </summary>
    private char code;
    private int index;
    /// <summary>
    /// Same array instance the caller passed in, so changes made to it outside this object show
    /// through Data().
    /// </summary>
    private byte[] data;

    /// <summary>
    /// Instantiates a new instance of the GlyphInfo class.
    /// </summary>
    /// <param name="selective">
    /// The unicode character for selective substitution
    /// </param>
    /// <param name="id">
    /// The glyph id of the character
    /// </param>
    /// <param name="substitutemap">
    /// The substitution code map
    /// </param>
    public GlyphInfo(char selective, int id, byte[] substitutemap)
    {
        this.code = selective;
        this.index = id;
        this.data = substitutemap;
    }

    /// <summary>
    /// Instantiates a new instance of the GlyphInfo class.
    /// </summary>
    /// <param name="code">
    /// The character code
    /// </param>
    /// <param name="substitutemap">
    /// The substitution code map
    /// </param>
    public GlyphInfo(int code, byte[] substitutemap)
    {
        // The int code goes into the glyph index, not the character, so Index() returns it and
        // Code() returns '\0'.
        this.index = code;
        this.data = substitutemap;
    }

    /// <summary>
    /// Gets the unicode character for selective substitution
    /// </summary>
    public char Code() => this.code;

    /// <summary>
    /// Sets the unicode character for selective substitution
    /// </summary>
    public void Code(char value)
    {
        this.code = value;
    }

    /// <summary>
    /// Gets the glyph id of the character
    /// </summary>
    public int Index() => this.index;

    /// <summary>
    /// Sets the glyph id of the character
    /// </summary>
    public void Index(int value)
    {
        this.index = value;
    }

    /// <summary>
    /// Gets substitution code map
    /// </summary>
    public byte[] Data() => this.data;

    /// <summary>
    /// Sets substitution code map
    /// </summary>
    public void Data(byte[] value)
    {
        this.data = value;
    }
}

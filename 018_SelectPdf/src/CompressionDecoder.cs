/*
 * Sets up a decoder instance around a required source Encoding and DecoderOptions, using
 * class-wide lookup tables that the static constructor builds once. Construction checks both
 * arguments before storing them and then calls InitializeHandle with IntPtr.Zero.
 */
using System;
using System.Text;
using System.Collections;
using System.Drawing.Imaging;

internal sealed partial class CompressionDecoder {
    private static readonly string[] names;
    private static readonly string[] namesWithDefault;
    private static readonly int[] levelTable;
    private static readonly Encoding fallbackEncoding;
    private Encoding encoding;
    /// <summary>
    /// Starts as an empty string, not null.
    /// </summary>
    private string text = string.Empty;
    private int[] offsets;
    /// <summary>
    /// Starts true for every new instance.
    /// </summary>
    private bool enabled = true;
    private Hashtable primaryMap;
    private Hashtable secondaryMap;
    private Hashtable tertiaryMap;
    private Hashtable auxiliaryMap;
    private IntPtr handle;
    private char[] buffer;
    private bool initialized;
    private ArrayList items;
    private Hashtable lookup;
    private Hashtable reverseLookup;
    private TabStopList tabStops;
    private int[] indices;
    private int count;
    private byte[] input;
    private byte[] output;
    private int position;
    private DecoderOptions options;
    private DecoderState state;
    /// <summary>
    /// Public lock object shared by all instances; code that locks on it is serialized across the
    /// whole class.
    /// </summary>
    public static object SyncRoot = new object();

    static CompressionDecoder() {
        names = new string[9] {
            ResourceStrings.GetString(-1997779299),
            ResourceStrings.GetString(-1997779096),
            ResourceStrings.GetString(-1997779101),
            ResourceStrings.GetString(-1997763698),
            ResourceStrings.GetString(-1997779074),
            ResourceStrings.GetString(-1997779127),
            ResourceStrings.GetString(-1997763692),
            ResourceStrings.GetString(-1997763687),
            ResourceStrings.GetString(-1997779132)
        };
        // Holds the same nine strings as names, in the same order, after one extra leading entry,
        // so names[i] equals namesWithDefault[i + 1].
        namesWithDefault = new string[10] {
            ResourceStrings.GetString(-1997779105),
            ResourceStrings.GetString(-1997779299),
            ResourceStrings.GetString(-1997779096),
            ResourceStrings.GetString(-1997779101),
            ResourceStrings.GetString(-1997763698),
            ResourceStrings.GetString(-1997779074),
            ResourceStrings.GetString(-1997779127),
            ResourceStrings.GetString(-1997763692),
            ResourceStrings.GetString(-1997763687),
            ResourceStrings.GetString(-1997779132)
        };
        // Fixed 21-entry table with valid indexes 0 through 20; its values never decrease as the
        // index grows.
        levelTable = new int[21] {
            0,
            0,
            1,
            1,
            2,
            2,
            2,
            2,
            3,
            3,
            3,
            3,
            3,
            3,
            3,
            3,
            4,
            4,
            4,
            4,
            4
        };
        // If the platform does not know this encoding name, GetEncoding throws and the type
        // initializer fails, so every later use of the class throws TypeInitializationException.
        fallbackEncoding = Encoding.GetEncoding(ResourceStrings.GetString(-1997768511));
    }

    public CompressionDecoder(Encoding sourceEncoding, DecoderOptions decoderOptions) {
        // A null encoding or null options throw before any field is set.
        if (sourceEncoding == null) {
            throw new Exception(ResourceStrings.GetString(-1997754039));
        }

        if (decoderOptions == null) {
            throw new Exception(ResourceStrings.GetString(-1997754039));
        }

        encoding = sourceEncoding;
        options = decoderOptions;
        InitializeHandle(IntPtr.Zero);
    }

    private enum HasherType {
        Hash10,
        Hash31
    }
}

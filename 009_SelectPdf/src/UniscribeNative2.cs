/*
 * Declares Platform Invoke entry points into Uniscribe (usp10) for itemizing, shaping, placing and
 * reordering text, plus kernel32 process-heap calls and structs that mirror the native Uniscribe
 * records. The usual Uniscribe order is ScriptItemize to split a string into ScriptItem runs, then
 * ScriptShape on each run to get glyphs, then ScriptPlace for advances and offsets, and
 * ScriptLayout to order runs visually. The heap calls can supply the unmanaged buffer taken by the
 * IntPtr overload of ScriptItemize. Field order in the structs matters, because the default
 * sequential layout must match the native records.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

internal sealed class UniscribeNative2 {
    #region ScriptItemize
    /// <summary>
    /// Passing the first ScriptItem by ref hands Uniscribe a pointer to the start of a managed
    /// array, which must hold cMaxItems records; the uint result is an HRESULT, zero on success.
    /// </summary>
    [DllImport("Usp10.dll", ExactSpelling = true, CharSet = CharSet.Unicode)]
    internal static extern uint ScriptItemize(
        string pwcInChars,
        int cInChars,
        int cMaxItems,
        ref ScriptDirection psControl,
        ref ScriptStateBits psState,
        ref ScriptItem pItems,
        ref int pcItems
    );

    [DllImport("Usp10.dll", ExactSpelling = true, CharSet = CharSet.Unicode)]
    internal static extern uint ScriptItemize(
        string pwcInChars,
        int cInChars,
        int cMaxItems,
        ref ScriptDirection psControl,
        ref ScriptStateBits psState,
        [In, Out] ScriptItem[] pItems,
        ref int pcItems
    );

    /// <summary>
    /// Takes unmanaged memory, such as a block from HeapAlloc on GetProcessHeap, which the caller
    /// must free with HeapFree; SetLastError keeps the Win32 error for Marshal.GetLastWin32Error.
    /// </summary>
    [DllImport("usp10.dll", CharSet = CharSet.Unicode, SetLastError = true)]
    internal static extern uint ScriptItemize(
        String pwcInChars,
        int cInChars,
        int cMaxItems,
        ref ScriptDirection psControl,
        ref ScriptStateBits psState,
        IntPtr pItems,
        ref int pcItems
    );
    #endregion

    #region Heap manipulation
    /// Return Type: HANDLE->void*
    [DllImport("kernel32.dll", SetLastError = true)]
    public static extern IntPtr GetProcessHeap();

    /// Return Type: PVOID->void*
    ///Param0: HANDLE->void*
    ///Param1: DWORD->unsigned int
    ///Param2: SIZE_T->unsigned int
    [DllImportAttribute("kernel32.dll", EntryPoint = "HeapAlloc")]
    public static extern IntPtr HeapAlloc(
        IntPtr p0,
        uint p1,
        int p2);

    /// Return Type: BOOL->int
    ///Param0: HANDLE->void*
    ///Param1: DWORD->unsigned int
    ///Param2: PVOID->void*
    [DllImportAttribute("kernel32.dll", SetLastError = true)]
    public static extern bool HeapFree(
        IntPtr p0,
        uint p1,
        IntPtr p2);
    #endregion
    #region ScriptShape
    /// <summary>
    /// Shapes one itemized run into glyph indices using that run's ScriptAnalysis; scriptCache
    /// starts as IntPtr.Zero and Uniscribe fills it, so the same cache should be reused for later
    /// ScriptShape and ScriptPlace calls.
    /// </summary>
    [DllImport("Usp10.dll", ExactSpelling = true, CharSet = CharSet.Unicode)]
    internal static extern uint ScriptShape(
        IntPtr hdc,
        ref IntPtr scriptCache,
        string text,
        int clusterCharCount,
        int glyphSize,
        ref ScriptAnalysis outgoingCache,
        ref ushort glyphVisualAttributesArray,
        ref ushort pcGlyphs,
        ref GlyphAttribute glyphLayoutAddr,
        ref int pcOutGlyphs);
    #endregion
    #region ScriptLayout
    /// <summary>
    /// Turns per-run bidi embedding levels into visual-to-logical and logical-to-visual index maps;
    /// each ref is the first element of an array holding runCount entries.
    /// </summary>
    [DllImport("Usp10.dll")]
    internal static extern uint ScriptLayout(
        int runCount,
        ref byte levels,
        ref int visualToLogical,
        ref int logicalToVisual);
    #endregion
    /// <summary>
    /// Computes advance widths and glyph offsets for glyphs returned by ScriptShape, with the same
    /// hdc and script cache.
    /// </summary>
    [DllImport("Usp10.dll")]
    internal static extern uint ScriptPlace(
        IntPtr hdc,
        ref IntPtr scriptCache,
        ref ushort glyphIndices,
        int glyphCount,
        ref GlyphAttribute glyphLayouts,
        ref ScriptAnalysis cache,
        ref int pxWidth,
        ref GlyphOffset glyphOffsetAddr,
        ref FontProperties goABC);
    /// <summary>
    /// Frees the script cache that ScriptShape and ScriptPlace filled.
    /// </summary>
    [DllImport("Usp10.dll")]
    internal static extern uint ScriptFreeCache(ref IntPtr scriptCache);
    #region Helper functions

    /// <summary>
    /// Keeps bits startBit through startBit+length-1 of A without shifting them down; e.g. A = 182,
    /// startBit 2, length 3 keeps bits 2 (4) and 4 (16), giving 20.
    /// </summary>
    public static int MaskBits(int A, int startBit, int length) {
        int newNumber = 0;
        for (int i = startBit; i < (startBit + length); i++) {
            // Math.Pow gives the single-bit mask for bit i, e.g. i = 3 gives 8.
            int currentValue = (int)Math.Pow(2, i);
            int extracted = A & currentValue;
            newNumber = newNumber | extracted;
        }

        return newNumber;
    }
    #endregion
    #region structs

    /// <summary>
    /// Per-glyph displacement from ScriptPlace, horizontal then vertical.
    /// </summary>
    internal struct GlyphOffset
    {
        #region fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public int HorizontalOffset;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public int VerticalOffset;
        #endregion
    }
    /// <summary>
    /// Packed per-glyph attribute bits held in one ushort.
    /// </summary>
    internal struct GlyphAttribute
    {
        #region fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public ushort Bits;
        #endregion
    }
    /// <summary>
    /// A 16-bit flag word followed by the run's ScriptStateBits, in native order.
    /// </summary>
    internal struct ScriptAnalysis
    {
        #region fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public ushort Flags;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public ScriptStateBits State;
        #endregion
    }

    /// <summary>
    /// One run from ScriptItemize; the item after the last run marks where the text ends.
    /// </summary>
    internal struct ScriptItem // SCRIPT_ITEM
    {
        #region fields
        // Character position of where in the input string this item begins
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public int CharPosition;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public ScriptAnalysis Analysis;
        #endregion
    }

    internal struct ScriptStateBits // SCRIPT_STATE
    {
        #region fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public ushort Bits;
        #endregion
    }
    /// <summary>
    /// The 32-bit control flags passed into ScriptItemize.
    /// </summary>
    internal struct ScriptDirection // SCRIPT_CONTROL
    {
        #region fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public int Flags;
        #endregion
    }
    #endregion
}

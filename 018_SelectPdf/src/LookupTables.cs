/// <summary>
/// Ten integer tables held in public static fields, so every caller shares the same arrays. Nothing
/// here sizes or bounds-checks them.
/// </summary>
internal sealed class LookupTables {
    public static int[] ShiftTable;
    public static int[] MaskTable;
    public static int[] OffsetTable;
    public static int[] WidthTable;
    public static int[] HeightTable;
    public static int[] StrideTable;
    public static int[] IndexTable;
    public static int[] WeightTable;
    public static int[] CodeTable;
    public static int[] LengthTable;
}

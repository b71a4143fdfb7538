/// <summary>
/// Stateless helpers that allocate rectangular jagged arrays, each row a separate array of the
/// given column count, filled with the element type's default (zero, or null for strings). Zero
/// rows give an empty outer array and zero columns give empty rows; a negative count makes the
/// array creation throw OverflowException.
/// </summary>
internal sealed class JaggedArrayFactory
{
    internal int[][] NewIntJagged( int rows, int columns )
    {
        int[][] result = new int[rows][];
        for ( int i = 0; i < rows; i++ )
        {
            // Each row is a distinct array, so writing to one row never affects another.
            result[i] = new int[columns];
        }
        return result;
    }

    internal string[][] NewStringJagged( int rows, int columns )
    {
        string[][] result = new string[rows][];
        for ( int i = 0; i < rows; i++ )
        {
            result[i] = new string[columns];
        }
        return result;
    }

    internal float[][] NewFloatJagged( int rows, int columns )
    {
        float[][] result = new float[rows][];
        for ( int i = 0; i < rows; i++ )
        {
            result[i] = new float[columns];
        }
        return result;
    }

    internal short[][] NewShortJagged( int rows, int columns )
    {
        short[][] result = new short[rows][];
        for ( int i = 0; i < rows; i++ )
        {
            result[i] = new short[columns];
        }
        return result;
    }

    internal byte[][] NewByteJagged( int rows, int columns )
    {
        byte[][] result = new byte[rows][];
        for ( int i = 0; i < rows; i++ )
        {
            result[i] = new byte[columns];
        }
        return result;
    }
}

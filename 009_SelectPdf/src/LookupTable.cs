/// <summary>
/// The indexer maps i to a row of _arr, either directly or through _idxArr offset by _idx, and
/// SetTables can replace all three.
/// </summary>
sealed class LookupTable
{
    byte[][] _arr;
    int[] _idxArr;
    int _idx;

    public LookupTable(byte[][] arr, int[] idx, int k)
    {
        SetTables(arr, idx, k);
    }

    public void SetTables(byte[][] arr, int[] idx, int k)
    {
        _arr = arr;
        _idxArr = idx;
        _idx = k;
    }

    public byte[] this[int i] 
    {
        get 
        { 
            if (_idxArr == null)
            {
                return _arr[i];
            }
            else
            {
                // With _idx 3, index 2 returns _arr[_idxArr[5]].
                return _arr[_idxArr[i + _idx]];
            }
        }
    }
}

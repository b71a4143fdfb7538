/// <summary>
/// Holds named byte blobs, a count, numeric values, labels, a name map keyed by int and a property
/// map keyed by string. All of these are plain settable fields with no checks. Getters return the
/// stored collections themselves, so a caller that changes them changes this object.
/// </summary>
internal sealed class ModelData {
    
    /// <summary>
    /// The three dictionaries start empty, but values and labels start null, so callers must check
    /// those two before use.
    /// </summary>
    private System.Collections.Generic.Dictionary<string, byte[]> blobs = new System.Collections.Generic.Dictionary<string, byte[]>();
    
    private int count;

    private double[] values;
    
    private string[] labels;
    
    private System.Collections.Generic.Dictionary<int, string> names = new System.Collections.Generic.Dictionary<int, string>();
    
    private System.Collections.Generic.Dictionary<string, object> properties = new System.Collections.Generic.Dictionary<string, object>();

    public ModelData() {
    }

    internal System.Collections.Generic.Dictionary<string, byte[]> GetBlobs() {
        return blobs;
    }

    internal void SetBlobs(System.Collections.Generic.Dictionary<string, byte[]> a) {
        blobs = a;
    }

    public int GetCount() {
        return count;
    }

    public void SetCount(int a) {
        count = a;
    }

    internal double[] GetValues() {
        return values;
    }

    internal void SetValues(double[] a) {
        values = a;
    }

    internal System.Collections.Generic.Dictionary<int, string> GetNames() {
        return names;
    }

    /// <summary>
    /// This SetBlobs overload replaces the names map, not blobs; the compiler picks among the three
    /// overloads by the dictionary's key and value types.
    /// </summary>
    internal void SetBlobs(System.Collections.Generic.Dictionary<int, string> a) {
        names = a;
    }

    internal System.Collections.Generic.Dictionary<string, object> GetProperties() {
        return properties;
    }

    /// <summary>
    /// This overload replaces the properties map.
    /// </summary>
    internal void SetBlobs(System.Collections.Generic.Dictionary<string, object> a) {
        properties = a;
    }

    internal string[] GetLabels() {
        return labels;
    }

    internal void SetLabels(string[] a) {
        labels = a;
    }
}

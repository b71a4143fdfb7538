/// <summary>
/// A read-only, index-addressed list of size providers with a Count.
/// </summary>
internal interface ISizeCollection {
    ISizeProvider this[int index] {
        get;
    }
    int Count();
}

/// <summary>
/// Lazily builds and caches two KeyBuilder settings objects, each given Visibility.PRIVATE and its
/// own name string. The first call creates the object, and every later call returns that same
/// instance.
/// </summary>
internal sealed class SharedProviders
{
    private static KeyBuilder privateSet;
    private static readonly object privateLock = new object();
    private static KeyBuilder publicSet;
    private static readonly object publicLock = new object();
    private static string privateName = StringTable.qdu(-1703354543);
    private static string publicName = StringTable.qdu(-1703361537);

    public static KeyBuilder GetPrivateSet()
    {
        lock (privateLock)
        {
            if (privateSet == null)
            {
                KeyBuilder set = new KeyBuilder();
                set.nun(Visibility.PRIVATE);
                set.nun(privateName);
                privateSet = set;
            }
            return privateSet;
        }
    }

    public static KeyBuilder GetPublicSet()
    {
        lock (publicLock)
        {
            if (publicSet == null)
            {
                KeyBuilder set = new KeyBuilder();
                set.nun(Visibility.PRIVATE);
                set.nun(publicName);
                publicSet = set;
            }
            return publicSet;
        }
    }
}

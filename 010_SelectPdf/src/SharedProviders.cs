/// <summary>
/// Lazily builds and caches two KeyBuilder settings objects, each given Visibility.PRIVATE and its
/// own name string. The first call creates the object, and every later call returns that same
/// instance.
/// </summary>
internal sealed class SharedProviders
{
    private static KeyBuilder privateSet;
    private static KeyBuilder publicSet;
    private static string privateName = StringTable.qdu(-1703354543);
    private static string publicName = StringTable.qdu(-1703361537);

    public static KeyBuilder GetPrivateSet()
    {
        if (privateSet == null)
        {
            privateSet = new KeyBuilder();
            privateSet.nun(Visibility.PRIVATE);
            privateSet.nun(privateName);
        }
        return privateSet;
    }

    public static KeyBuilder GetPublicSet()
    {
        if (publicSet == null)
        {
            publicSet = new KeyBuilder();
            publicSet.nun(Visibility.PRIVATE);
            publicSet.nun(publicName);
        }
        return publicSet;
    }
}

/// <summary>
/// Holds one DestinationValueConverter and one ActivatorResolver as shared instances, created by
/// the static constructor before first use; the setters are private, so callers always get these
/// same two objects.
/// </summary>
internal static class ServiceLocator
{
    private static DestinationValueConverter primaryProvider;
    private static ActivatorResolver secondaryProvider;

    static ServiceLocator()
    {
        SetPrimaryProvider(new DestinationValueConverter());
        SetSecondaryProvider(new ActivatorResolver());
    }

    public static DestinationValueConverter GetPrimaryProvider()
    {
        return primaryProvider;
    }

    private static void SetPrimaryProvider(DestinationValueConverter value)
    {
        primaryProvider = value;
    }

    public static ActivatorResolver GetSecondaryProvider()
    {
        return secondaryProvider;
    }

    private static void SetSecondaryProvider(ActivatorResolver value)
    {
        secondaryProvider = value;
    }
}

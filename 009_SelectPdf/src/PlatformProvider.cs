/// <summary>
/// Exposes values from an aek settings object through typed getters. GetOptionalValue returns null
/// instead of the StateRecord when its Version() is 0. GetSource always returns null.
/// </summary>
internal sealed class PlatformProvider : BindingProvider
{
    private aek settings;

    internal PlatformProvider(aek settings)
    {
        this.settings = settings;
    }

    internal GeneralizedTime GetPrimaryFormat()
    {
        return settings.mho();
    }

    internal GeneralizedTime GetSecondaryFormat()
    {
        return settings.mhp();
    }

    internal ObjectArray3 GetTertiaryFormat()
    {
        return settings.mhn();
    }

    internal object GetOptionalValue()
    {
        StateRecord record = settings.mhq();
        if (record.Version() == 0)
        {
            return null;
        }
        return record;
    }

    protected override ExpressionTable GetSource()
    {
        return null;
    }
}

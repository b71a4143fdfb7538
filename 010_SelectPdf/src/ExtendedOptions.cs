/// <summary>
/// Adds two switches to OptionsBase that can only be turned on. The copy constructor copies both
/// after the base copy, and each Enable method returns the same instance for chaining.
/// </summary>
public sealed class ExtendedOptions : OptionsBase
{
    protected internal bool primaryEnabled;
    protected internal bool secondaryEnabled;
    public ExtendedOptions(ExtendedOptions other) : base(other)
    {
        primaryEnabled=other.primaryEnabled;
        secondaryEnabled=other.secondaryEnabled;
    }
    public ExtendedOptions EnablePrimary() {
        primaryEnabled=true;
        return this;
    }
    public ExtendedOptions EnableSecondary() {
        secondaryEnabled=true;
        return this;
    }
}

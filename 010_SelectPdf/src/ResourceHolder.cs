/// <summary>
/// Pairs an amf source fixed at construction with a ServiceDescriptor target that starts null and
/// is set through the chaining WithTarget.
/// </summary>
internal sealed class ResourceHolder
{
    private readonly amf app;
    private ServiceDescriptor ano;

    public ResourceHolder(amf app)
    {
        this.app = app;
    }

    public amf GetSource()
    {
        return this.app;
    }

    public ServiceDescriptor GetTarget()
    {
        return this.ano;
    }

    public ResourceHolder WithTarget(ServiceDescriptor and)
    {
        this.ano = and;
        return this;
    }
}

/// <summary>
/// Mutable holder for a connection handler, initially null, and a capacity that starts at 0x0b (11)
/// and takes any value without checks.
/// </summary>
sealed class HandlerConfig
{
    private ConnectionHandler handler;
    private int capacity = 0x0b;

    public HandlerConfig()
    {
    }

    public ConnectionHandler GetHandler()
    {
        return handler;
    }

    public void SetHandler(ConnectionHandler handler)
    {
        this.handler = handler;
    }

    public int GetCapacity()
    {
        return capacity;
    }

    public void SetCapacity(int capacity)
    {
        this.capacity = capacity;
    }
}

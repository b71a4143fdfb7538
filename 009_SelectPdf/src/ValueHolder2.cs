/// <summary>
/// Fill2 that holds one DeviceColor, read with GetValue and replaced with SetValue.
/// </summary>
internal sealed class ValueHolder2 : Fill2
{
    private DeviceColor value;
    public ValueHolder2(DeviceColor value)
    {
        this.value = value;
    }
    public DeviceColor GetValue()
    {
        return value;
    }
    public void SetValue(DeviceColor value)
    {
        this.value = value;
    }
}

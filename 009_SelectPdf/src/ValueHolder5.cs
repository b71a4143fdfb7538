/// <summary>
/// Wraps one object, possibly null, fixed at construction with no setter.
/// </summary>
internal sealed class ValueHolder5 {
    private object value;
    public ValueHolder5(object value) {
        this.value = value;
    }
    public object Value {
        get {
            return value;
        }
    }
}

/// <summary>
/// Carries a single script id string that can be set and read without validation.
/// </summary>
internal sealed class ScriptReference {
    private string scriptId;

    public string ScriptId {
        get {
            var self = this;
            var value = self.scriptId;
            return value;
        }
        set => scriptId = value;
    }
}

/// <summary>
/// Holds a loaded script's id, address and function list, and compares instances by value. Equals
/// and GetHashCode read the same three fields plus EqualityContract, so equal objects always hash
/// alike. ToString wraps the text that PrintMembers writes. Clone goes through the protected copy
/// constructor.
/// </summary>
internal sealed class ScriptReference : System.IEquatable<ScriptReference> {
    private string scriptId;
    private string url;
    private ScriptFunction[] functions;
    /// <summary>
    /// The copy shares the original's Functions array, so changing an element through one object
    /// shows in the other.
    /// </summary>
    protected ScriptReference(ScriptReference original) {
        scriptId = original.scriptId;
        url = original.url;
        functions = original.functions;
    }
    /// <summary>
    /// Equals compares this type tag and GetHashCode mixes it in; because the class is sealed, it
    /// is always typeof(ScriptReference).
    /// </summary>
    protected System.Type EqualityContract {
        get {
            return typeof(ScriptReference);
        }
    }
    public string ScriptId {
        get {
            return scriptId;
        }
        set {
            scriptId = value;
        }
    }
    public string Url {
        get {
            return url;
        }
        set {
            url = value;
        }
    }
    public ScriptFunction[] Functions {
        get {
            return functions;
        }
        set {
            functions = value;
        }
    }
    public override string ToString() {
        System.Text.StringBuilder builder = new System.Text.StringBuilder(StringResolver.Decode(-75635696));
        builder.Append(StringResolver.Decode(-75670723));
        // PrintMembers always returns true, so a space always comes before the closing brace.
        if (PrintMembers(builder)) {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(System.Text.StringBuilder builder) {
        // Throws InsufficientExecutionStackException rather than overflowing the stack when
        // printing nests deeply.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.Decode(-75635675));
        builder.Append((object)ScriptId);
        builder.Append(StringResolver.Decode(-75635253));
        builder.Append((object)Url);
        builder.Append(StringResolver.Decode(-75635238));
        // Arrays do not override ToString, so this writes the array's type name, not its elements.
        builder.Append((object)Functions);
        return true;
    }
    public static bool operator !=(ScriptReference left, ScriptReference right) {
        return !(left == right);
    }
    public static bool operator ==(ScriptReference left, ScriptReference right) {
        // The same reference, or both null, counts as equal; a null left with a non-null right is
        // unequal.
        if ((object)left == (object)right) {
            return true;
        }
        if ((object)left == null) {
            return false;
        }
        return left.Equals(right);
    }
    public override int GetHashCode() {
        // Each step multiplies the running hash by -1521134295 and adds the next field's hash; a
        // null field adds 0.
        int hash = System.Collections.Generic.EqualityComparer<System.Type>.Default.GetHashCode(EqualityContract) * -1521134295;
        hash = (hash + System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(scriptId)) * -1521134295;
        hash = (hash + System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(url)) * -1521134295;
        // The default array comparer uses reference identity, so distinct arrays with the same
        // contents make two objects unequal.
        return hash + System.Collections.Generic.EqualityComparer<ScriptFunction[]>.Default.GetHashCode(functions);
    }
    public override bool Equals(object obj) {
        // as yields null for any other type, so such objects compare unequal.
        return Equals(obj as ScriptReference);
    }
    public bool Equals(ScriptReference other) {
        if ((object)this == (object)other) {
            return true;
        }
        if ((object)other == null) {
            return false;
        }
        // Null strings equal only null strings.
        return EqualityContract == other.EqualityContract
            && System.Collections.Generic.EqualityComparer<string>.Default.Equals(scriptId, other.scriptId)
            && System.Collections.Generic.EqualityComparer<string>.Default.Equals(url, other.url)
            && System.Collections.Generic.EqualityComparer<ScriptFunction[]>.Default.Equals(functions, other.functions);
    }
    public ScriptReference Clone() {
        return new ScriptReference(this);
    }
}

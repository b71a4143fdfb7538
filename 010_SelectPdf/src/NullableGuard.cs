/// <summary>
/// Unwraps a nullable struct, throwing a plain Exception with a table message when it holds no
/// value.
/// </summary>
internal static class NullableGuard {
    public static T GetValueOrThrow<T>(global::System.Nullable<T> value) where T : struct {
        if (!value.HasValue) {
            throw new global::System.Exception(StringTable.Get(-1702955119));
        }

        T result = value.Value;
        return result;
    }
}

/// <summary>
/// Pairs a backend node id, typed as object so that any value fits, with an integer execution
/// context id that defaults to zero.
/// </summary>
internal sealed class BackendNodeReference {
    private object backendNodeId;
    private int executionContextId;

    public object BackendNodeId {
        get {
            var self = this;
            var value = self.backendNodeId;
            return value;
        }
        set => backendNodeId = value;
    }

    public int ExecutionContextId {
        get {
            var self = this;
            var value = self.executionContextId;
            return value;
        }
        set => executionContextId = value;
    }
}

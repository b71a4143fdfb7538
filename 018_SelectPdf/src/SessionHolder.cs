/// <summary>
/// Wraps a CdpClient reference that is set at construction; the Session property reads or replaces
/// it.
/// </summary>
internal sealed class SessionHolder {
    private CdpClient session;

    internal SessionHolder(CdpClient client) {
        Session = client;
    }

    public CdpClient Session {
        get {
            var self = this;
            var value = self.session;
            return value;
        }
        set => session = value;
    }
}

/// <summary>
/// A settable set of audio parameters for an element: sample rate, bit rate, encoding, channels,
/// and the connection transport.
/// </summary>
internal interface IConnectionOptions2 : IElementBase {
    int SampleRate();
    void SampleRate(int value);
    int BitRate();
    void BitRate(int value);
    void Encoding(AudioEncoding value);
    AudioEncoding Encoding();
    AudioChannels Channels();
    void Channels(AudioChannels value);
    ConnectionTransport Transport();
    void Transport(ConnectionTransport value);
}

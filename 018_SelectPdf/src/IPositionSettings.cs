/// <summary>
/// Audio settings attached to a document provider: sample rate, bit rate, encoding and channels,
/// plus a file name and a duration.
/// </summary>
internal interface IPositionSettings : IDocumentProvider {
    int SampleRate();
    void SampleRate(int value);
    int BitRate();
    void BitRate(int value);
    void Encoding(AudioEncoding value);
    AudioEncoding Encoding();
    AudioChannels Channels();
    void Channels(AudioChannels value);
    string FileName();
    void FileName(string value);
    int Duration();
    void Duration(int value);
}

/// <summary>
/// Reads a run of public-key and password session-key packets from a ByteSource, then requires the
/// next packet to be the encrypted data header. Each session packet is wrapped together with that
/// header. Callers read the wrapped entries by index or through a read-only enumeration.
/// </summary>
internal sealed class EncryptedPacketList : BaseBinding
{
    private readonly HeaderBase header;
    private readonly System.Collections.IList packets=ListFactory.CreateList();
    
    public EncryptedPacketList(ByteSource source)
    {
        while (source.PeekTag() == KeyMaterial.PublicKeyEncryptedSession || source.PeekTag() == KeyMaterial.SymmetricKeyEncryptedSessionKey)
        {
            packets.Add(source.ReadPacket());
        }
    Payload packet = source.ReadPacket();
    // Any other packet, including null, throws IOException whose text ends with the packet's
    // ToString, or with nothing for null.
    if(!(packet is HeaderBase))
    {
        string message=StringTable.Get(-1703238249);
        string description;
        if(packet==null){description=null;}else{description=packet.ToString();}
    
    throw new System.IO.IOException(message+description);}
    header=(HeaderBase)packet;
    
    for(int i=0;i!=packets.Count;i++)
    {
    // Packets that are not public-key sessions are taken as symmetric-key sessions, since the
    // reading loop admits only these two tags.
    if(packets[i] is PublicKeySessionPacket)
    {packets[i]=new PublicKeyEncryptedEntry((PublicKeySessionPacket)packets[i],
    
    header);}else{packets[i]=
    
    new PasswordEncryptedEntry((SymmetricKeySessionPacket)packets[i],header);}}}
    
    [System.Runtime.CompilerServices.IndexerName("Packet")]
    public SignedStreamReader this[int index]
    {
        get
        {
        return (SignedStreamReader)packets[index];}
    }
    
    public object GetPacketObject(int index)
    {
    
    return this[index];}
    
    public int GetCount()
    {
    return packets.Count;}
    
    public int GetLength()
    {
    
    return packets.Count;}
    
    public bool IsEmpty()
    {
    
    return packets.Count==0;}
    public System.Collections.IEnumerable Enumerate()
    {return new ReadOnlyEnumerable(packets);}
}

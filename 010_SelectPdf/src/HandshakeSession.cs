/*
 * Runs the server side of a handshake. Handshake wires a transcript, a record transport and the
 * writer together. ProcessHandshake then reads the peer's opening message, writes the reply and
 * the optional messages after it, reads the peer's answers and swaps finished values, then returns
 * a GuardedTransport. All per-connection data lives in one HandshakeState and in the
 * InflateTreeInfo given to its transcript, which the helpers read and fill in a fixed order. Any
 * failure sends an alert on the transport, and Cleanup then releases the state's key objects.
 */
using System;
using System.IO;

internal sealed class HandshakeSession
    : ProtocolHandler
{
    protected bool enabled = true;
    public HandshakeSession(RandomSource2 random)
        : base(random)
    {
    }
    public bool IsEnabled()
    {
        return enabled;
    }
    public void SetEnabled(bool value)
    {
        enabled = value;
    }
    public GuardedTransport Handshake(IDocumentWriter writer, IDigestStream stream)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringTable.Get(-1703179032));
        }
        if (stream == null)
        {
            throw new ArgumentNullException(StringTable.Get(-1703179035));
        }
        HandshakeState state;
        RawTransport transport;
        // This object goes to the transcript below, and the helpers later fetch it through
        // state.transcript.GetParameters().
        InflateTreeInfo parameters = new InflateTreeInfo();
        parameters.startIndex = 0;
        state = new HandshakeState();
        state.connection = writer;
        state.transcript = new AlwaysTrueFlag(randomSource, parameters);
        // The salt mixes the writer's seed with the transcript's nonce, so the transcript must
        // exist first. BuildClientHello later writes this salt into the reply.
        parameters.saltBuffer = StreamCloser.Compute(writer.GetSeed(), state.transcript.GetNonce());
        writer.SetContext(state.transcript);
        transport = new RawTransport(stream, state.transcript, writer, 22);
        ((ICommandSink)writer).Configure(transport);
        // An AlertException keeps its own code. An IOException sends code 80 and is rethrown
        // unchanged. Any other exception sends code 80 and is wrapped in a new AlertException, so
        // callers only see IOException or AlertException.
        try
        {
            return ProcessHandshake(state, transport);
        }
        catch (AlertException alert)
        {
            SendAlert(state, transport, alert.GetAlertCode());
            throw alert;
        }
        catch (IOException ioError)
        {
            SendAlert(state, transport, (byte)80);
            throw ioError;
        }
        catch (Exception error)
        {
            SendAlert(state, transport, (byte)80);
            throw new AlertException((byte)80, error);
        }
        finally
        {
            // This also runs on success, so the key buffer never outlives this call.
            parameters.ClearKeyBuffer();
        }
    }
    internal void SendAlert(HandshakeState state, RawTransport transport, byte code)
    {
        // The alert goes out first, then Cleanup releases the reader and the key exchange.
        transport.Abort(code);
        Cleanup(state);
    }
    internal GuardedTransport ProcessHandshake(HandshakeState state, RawTransport transport)
    {
        MessageChannel channel;
        MessageChannel.Message message;
        RecordSet2 peerRecords;
        InflateTreeInfo parameters = state.transcript.GetParameters();
        channel = new MessageChannel(state.transcript, transport, state.connection.GetLimit());
        message = channel.ReadMessage();
        // The first message must have type 1. Any other type ends the handshake with alert 10
        // before anything is sent.
        if (message.Type() == 1)
        {
            ParseServerHello(state, message.Body());
        }
        else
        {
            throw new AlertException((byte)10);
        }
        System.Collections.IList entries;
        byte[] keyExchangeData;
        IStreamSegment handshakeHash;
        ProtocolVersion version;
        TaggedValue extra;
        byte[] expectedFinished, localFinished;
        // The reply is built before the next lines because BuildClientHello sets the server
        // version and may set parameters.version, and the next lines read both.
        byte[] hello = BuildClientHello(state);
        Negotiate(transport, parameters.version);
        version = state.transcript.GetVersion();
        transport.SetRemoteKey(version);
        transport.SetLocalKey(version);
        channel.Transfer((byte)2, hello);
        channel.Transfer();
        entries = state.connection.GetEntries();
        // Entries are optional. When the writer returns none, no type-23 message is sent.
        if (entries != null)
        {
            byte[] entryData = Negotiate(entries);
            channel.Transfer((byte)23, entryData);
        }
        state.sender = state.connection.CreateReader();
        state.sender.Setup((IObjectCodec)state.transcript);
        state.peerCertificate = state.connection.CreateEncoder();
        peerRecords = null;
        // Without a certificate source, the sender is set up without one, no type-11 message goes
        // out, and peerRecords stays null.
        if (state.peerCertificate == null)
        {
            state.sender.Setup();
        }
        else
        {
            state.sender.Setup(state.peerCertificate);
            peerRecords = state.peerCertificate.KeyProvider();
            byte[] recordData = Negotiate(peerRecords);
            channel.Transfer((byte)11, recordData);
        }
        // expectsStatus can only come out of BuildClientHello as true. It is cleared here when
        // there are no records, so type 22 is sent only after a non-empty type-11 message.
        if (peerRecords == null || peerRecords.IsEmpty())
        {
            state.expectsStatus = false;
        }
        if (state.expectsStatus)
        {
            extra = state.connection.GetExtra();
            if (extra != null)
            {
                byte[] extraData = SerializeMessage(state, extra);
                channel.Transfer((byte)22, extraData);
            }
        }
        keyExchangeData = state.sender.Generate();
        // A null result from Generate means the type-12 message is skipped.
        if (keyExchangeData != null)
        {
            channel.Transfer((byte)12, keyExchangeData);
        }
        if (state.peerCertificate != null)
        {
            state.localCertificate = state.connection.GetAuxInfo();
            if (state.localCertificate != null)
            {
                // The certificate's attributes must be present exactly when the transcript is in
                // extended mode. A mismatch either way ends with alert 80.
                if (BinaryIO.IsExtendedMode((IObjectCodec)state.transcript) != (state.localCertificate.GetAttributes() != null))
                {
                    throw new AlertException((byte)80);
                }
                state.sender.Setup(state.localCertificate);
                byte[] requestData = SerializeCertificate(state, state.localCertificate);
                channel.Transfer((byte)13, requestData);
                BinaryIO.Process(channel.GetHash(), state.localCertificate.GetAttributes());
            }
        }
        // An empty type-14 message closes this flight, and the hash is sealed right after it.
        channel.Transfer((byte)14, BinaryIO.EmptyBytes);
        channel.GetHash().Seal();
        message = channel.ReadMessage();
        // The peer may send type 23 first. If it doesn't, the writer's entries are set to null.
        if (message.Type() == 23)
        {
            ProcessCertificates(state, message.Body());
            message = channel.ReadMessage();
        }
        else
        {
            state.connection.SetEntries(null);
        }
        // With no local certificate, the sender consumes without records, so the current message
        // must already be type 16. With a certificate, a type-11 message is processed and the next
        // message read. If type 11 is missing, extended mode fails with alert 10, and otherwise an
        // empty record set is stored.
        if (state.localCertificate == null)
        {
            state.sender.Consume();
        }
        else if (message.Type() == 11)
        {
            ProcessMessage(state, message.Body());
            message = channel.ReadMessage();
        }
        else
        {
            if (BinaryIO.IsExtendedMode((IObjectCodec)state.transcript))
            {
                throw new AlertException((byte)10);
            }
            SetPeerMessage(state, RecordSet2.Empty);
        }
        if (message.Type() == 16)
        {
            ApplyRecords(state, message.Body());
        }
        else
        {
            throw new AlertException((byte)10);
        }
        // The snapshot is taken after type 16 and before the optional type-15 message.
        // VerifySignature therefore checks a digest of the messages up to type 16, and macBuffer
        // comes from the same snapshot for the non-extended case.
        handshakeHash = channel.Snapshot();
        parameters.macBuffer = StreamCloser.Compute((IObjectCodec)state.transcript, handshakeHash, (byte[])null);
        StreamCloser.Compute((IObjectCodec)state.transcript, state.sender);
        transport.BeginPendingState(state.connection.OpenStream());
        // A type-15 message is read and checked only when SetPeerMessage picked a group and
        // HasPendingKey reports one is needed.
        if (HasPendingKey(state))
        {
            byte[] verifyData = channel.Transfer((byte)15);
            VerifySignature(state, verifyData, handshakeHash);
        }
        // expectedFinished is computed before the peer's type-20 message is read. localFinished is
        // computed after it and after the optional type-4 message. Swapping these steps would
        // compute each value over a different set of messages.
        expectedFinished = BinaryIO.Process((IObjectCodec)state.transcript, StringTable.Get(-1703178922), StreamCloser.Compute((IObjectCodec)state.transcript, channel.GetHash(), (byte[])null));
        AssertMatch(channel.Transfer((byte)20), expectedFinished);
        if (state.requestsCertificate)
        {
            RecordItem item = state.connection.GetDefaultPosition();
            byte[] itemData = SerializeRecord(state, item);
            channel.Transfer((byte)4, itemData);
        }
        localFinished = BinaryIO.Process((IObjectCodec)state.transcript, StringTable.Get(-1703178932), StreamCloser.Compute((IObjectCodec)state.transcript, channel.GetHash(), (byte[])null));
        channel.Transfer((byte)20, localFinished);
        // The writer is notified and the transport wrapped only after both finished values have
        // been exchanged.
        channel.Finish();
        state.connection.NotifyComplete();
        return new GuardedTransport(transport);
    }
    protected void Cleanup(HandshakeState state)
    {
        // Each member is released and then set to null, so a second call does nothing.
        if (state.reader != null)
        {
            state.reader.Release();
            state.reader = null;
        }
        if (state.keyExchange != null)
        {
            state.keyExchange.Reset();
            state.keyExchange = null;
        }
    }
    protected byte[] SerializeCertificate(HandshakeState state, PayloadEnvelope envelope)
    {
        // Each of the three serializers writes one object into a fresh MemoryStream and returns a
        // copy of its bytes.
        MemoryStream buffer = new MemoryStream();
        envelope.Write(buffer);
        return buffer.ToArray();
    }
    protected byte[] SerializeMessage(HandshakeState state, TaggedValue value)
    {
        MemoryStream buffer = new MemoryStream();
        value.WriteTo(buffer);
        return buffer.ToArray();
    }
    protected byte[] SerializeRecord(HandshakeState state, RecordItem item)
    {
        MemoryStream buffer = new MemoryStream();
        item.Encode(buffer);
        return buffer.ToArray();
    }
    /// <summary>
    /// Writes the reply body in order: version, salt, an empty opaque field, the chosen suite, the
    /// chosen method byte, then extensions if any. Every choice comes from the writer but must be
    /// among what ParseServerHello read from the peer, otherwise alert 80.
    /// </summary>
    protected byte[] BuildClientHello(HandshakeState state)
    {
        InflateTreeInfo parameters = state.transcript.GetParameters();
        MemoryStream buffer = new MemoryStream();
        int selectedIndex;
        byte selectedByte;
        ProtocolVersion version = state.connection.ResolveMode();
        // The writer's version must be supported by the peer version stored in ParseServerHello.
        if (!version.Supports(state.transcript.GetClientVersion()))
        {
            throw new AlertException((byte)80);
        }
        state.transcript.SetServerVersion(version);
        BinaryIO.Process(state.transcript.GetVersion(), buffer);
        buffer.Write(parameters.GetSaltBuffer(), 0, parameters.GetSaltBuffer().Length);
        BinaryIO.Process(BinaryIO.EmptyBytes, buffer);
        selectedIndex = state.connection.SelectIndex();
        // The suite is refused if the peer didn't list it, if it is 0, if MarkerValidator flags
        // it, or if BinaryIO rejects it for the chosen version. For example, a peer listing only 7
        // and 9 forces the writer to pick one of those two.
        if (!ArrayUtil.Contains(state.cipherSuites, selectedIndex) || (selectedIndex == 0 || MarkerValidator.IsMarkerValue(selectedIndex) || !BinaryIO.Process(selectedIndex, state.transcript.GetVersion())))
        {
            throw new AlertException((byte)80);
        }
        Negotiate(selectedIndex, (byte)80);
        parameters.endIndex = selectedIndex;
        selectedByte = state.connection.SelectByte();
        if (!ArrayUtil.Contains(state.compressionMethods, selectedByte))
        {
            throw new AlertException((byte)80);
        }
        parameters.marker = selectedByte;
        BinaryIO.Process(selectedIndex, buffer);
        BinaryIO.Process(selectedByte, buffer);
        state.serverExtensions = ExtensionUtil.EnsureDictionary(state.connection.FinalizeOptions());
        // When ParseServerHello turned secure renegotiation on and the writer's options lack key
        // 65281, an entry built from an empty array is added, so the reply always carries that
        // key.
        if (state.secureRenegotiation)
        {
            byte[] renegotiation = BinaryIO.Process(state.serverExtensions, 65281);
            if (renegotiation == null)
            {
                state.serverExtensions[65281] = StreamCloser.Convert(BinaryIO.EmptyBytes);
            }
        }
        if (parameters.IsAuthenticated())
        {
            ExtensionUtil.AddAuthentication(state.serverExtensions);
        }
        // These settings only change when at least one extension exists. Otherwise expectsStatus
        // and requestsCertificate keep their default of false.
        if (state.serverExtensions.Count > 0)
        {
            parameters.isEncrypted = ExtensionUtil.HasEncryption(state.serverExtensions);
            parameters.version = Negotiate(state.isServer, state.clientExtensions, state.serverExtensions, (byte)80);
            parameters.isFinal = ExtensionUtil.HasFinal(state.serverExtensions);
            // Both flags also need isServer to be false, which is the default since nothing here
            // assigns it.
            state.expectsStatus = !state.isServer && BinaryIO.Process(state.serverExtensions, 5, (byte)80);
            state.requestsCertificate = !state.isServer && BinaryIO.Process(state.serverExtensions, 35, (byte)80);
            StreamCloser.Compute(buffer, state.serverExtensions);
        }
        parameters.currentIndex = StreamCloser.Compute((IObjectCodec)state.transcript, parameters.GetEndIndex());
        parameters.lastIndex = 12;
        return buffer.ToArray();
    }
    protected void SetPeerMessage(HandshakeState state, RecordSet2 records)
    {
        // Stores the peer's record set at most once. A local certificate is required, and a second
        // call raises alert 10. An empty set only lets the sender consume, while a non-empty set
        // picks selectedGroup, which HasPendingKey and VerifySignature rely on later.
        if (state.localCertificate == null)
        {
            throw new InvalidOperationException();
        }
        if (state.peerMessage != null)
        {
            throw new AlertException((byte)10);
        }
        state.peerMessage = records;
        if (records.IsEmpty())
        {
            state.sender.Consume();
        }
        else
        {
            state.selectedGroup = BinaryIO.Process(records, state.peerCertificate.KeyProvider());
            state.sender.Accept(records);
        }
        state.connection.SetUnsupported(records);
    }
    protected void ProcessMessage(HandshakeState state, byte[] data)
    {
        MemoryStream input = new MemoryStream(data, false);
        // The body is parsed as one record set and passed to EnsureConsumed before it is stored.
        RecordSet2 records = RecordSet2.ReadFrom(input);
        StreamCloser.EnsureConsumed(input);
        SetPeerMessage(state, records);
    }
    protected void VerifySignature(HandshakeState state, byte[] data, IStreamSegment handshakeHash)
    {
        if (state.localCertificate == null)
        {
            throw new InvalidOperationException();
        }
        MemoryStream input = new MemoryStream(data, false);
        AlwaysTrueFlag context = state.transcript;
        SignedBlock signed = SignedBlock.Parse(context, input);
        StreamCloser.EnsureConsumed(input);
        try
        {
            ExtraData algorithm = signed.GetAlgorithm();
            byte[] hash;
            // In extended mode, BinaryIO checks the signature's algorithm against the local
            // certificate's attributes, and the digest comes from the snapshot using that
            // algorithm's hash. Otherwise the macBuffer computed from the same snapshot in
            // ProcessHandshake is used.
            if (BinaryIO.IsExtendedMode((IObjectCodec)context))
            {
                BinaryIO.Process(state.localCertificate.GetAttributes(), algorithm);
                hash = handshakeHash.GetDigest(algorithm.GetHashId());
            }
            else
            {
                hash = context.GetParameters().GetMacBuffer();
            }
            // The key comes from the peer's first record. selectedGroup becomes non-negative only
            // after a non-empty set is stored, so item 0 exists when ProcessHandshake calls this.
            AlgorithmCore publicKey = PublicKeyReader.ReadPublicKey(state.peerMessage.GetItem(0).GetSubjectKey());
            ISerializer verifier = BinaryIO.Load((byte)state.selectedGroup);
            verifier.SetParameters(context);
            if (!verifier.VerifyData(algorithm, signed.GetSignature(), publicKey, hash))
            {
                throw new AlertException((byte)51);
            }
        }
        catch (AlertException alert)
        {
            throw alert;
        }
        catch (Exception error)
        {
            throw new AlertException((byte)51, error);
        }
    }
    protected void ParseServerHello(HandshakeState state, byte[] data)
    {
        MemoryStream input = new MemoryStream(data, false);
        // Reads the peer's opening message in wire order. The version, random, suites, methods and
        // extensions go into state, parameters and the writer, and BuildClientHello later chooses
        // from them.
        ProtocolVersion version = BinaryIO.ReadVersion(input);
        if (!version.IsValid())
        {
            throw new AlertException((byte)47);
        }
        int suiteBytes;
        InflateTreeInfo parameters;
        int methodCount;
        byte[] renegotiation;
        // The random is a fixed 32 bytes. The opaque field after it may hold at most 32 bytes,
        // else alert 47.
        byte[] random = BinaryIO.Fetch(32, input);
        if (BinaryIO.ReadOpaque(input).Length > 32)
        {
            throw new AlertException((byte)47);
        }
        BinaryIO.ReadOpaque(input);
        suiteBytes = BinaryIO.ReadLength(input);
        // The length is in bytes, with two bytes per suite, so it must be even and at least 2. For
        // example, 6 gives 3 suites, while 0 or 5 gives alert 50.
        if (suiteBytes < 2 || (suiteBytes & 1) != 0)
        {
            throw new AlertException((byte)50);
        }
        state.cipherSuites = BinaryIO.ReadArray(suiteBytes / 2, input);
        methodCount = BinaryIO.Process(input);
        // At least one method byte is required, else alert 47.
        if (methodCount < 1)
        {
            throw new AlertException((byte)47);
        }
        state.compressionMethods = BinaryIO.Load(methodCount, input);
        state.clientExtensions = StreamCloser.Convert(input);
        AlwaysTrueFlag context = state.transcript;
        parameters = context.GetParameters();
        parameters.isAuthenticated = ExtensionUtil.HasAuthentication(state.clientExtensions);
        // When the writer is strict, a peer without the authentication extension is refused with
        // alert 40.
        if (!parameters.IsAuthenticated() && state.connection.IsStrict())
        {
            throw new AlertException((byte)40);
        }
        context.SetClientVersion(version);
        state.connection.SetMode(version);
        state.connection.SetStrict(ArrayUtil.Contains(state.cipherSuites, 22016));
        parameters.ivBuffer = random;
        state.connection.SetCodes(state.cipherSuites);
        state.connection.SetByteCodes(state.compressionMethods);
        // Either suite code 255 or extension 65281 turns secure renegotiation on. The extension's
        // value must also equal the encoding of an empty array, else alert 40.
        if (ArrayUtil.Contains(state.cipherSuites, 255))
        {
            state.secureRenegotiation = true;
        }
        renegotiation = BinaryIO.Process(state.clientExtensions, 65281);
        if (renegotiation != null)
        {
            state.secureRenegotiation = true;
            if (!ArrayUtil.AreEqual(renegotiation, StreamCloser.Convert(BinaryIO.EmptyBytes)))
            {
                throw new AlertException((byte)40);
            }
        }
        ((ICommandSink)state.connection).Configure(state.secureRenegotiation);
        // Extensions are validated and passed to the writer only when the peer sent any.
        if (state.clientExtensions != null)
        {
            ExtensionUtil.Validate(state.clientExtensions);
            state.connection.SetOptions(state.clientExtensions);
        }
    }
    protected void ApplyRecords(HandshakeState state, byte[] data)
    {
        MemoryStream input = new MemoryStream(data, false);
        // The sender consumes the type-16 body, which must then be fully read.
        state.sender.Consume(input);
        StreamCloser.EnsureConsumed(input);
    }
    protected void ProcessCertificates(HandshakeState state, byte[] data)
    {
        System.Collections.IList entries = StreamCloser.ReadList(new MemoryStream(data, false));
        state.connection.SetEntries(entries);
    }
    protected bool HasPendingKey(HandshakeState state)
    {
        // selectedGroup stays -1 until SetPeerMessage stores a non-empty record set, so with no
        // group no type-15 message is expected.
        if (state.selectedGroup < 0)
        {
            return false;
        }
        return BinaryIO.Fetch((byte)state.selectedGroup);
    }
    /// <summary>
    /// Created fresh for each Handshake call and passed to every helper.
    /// </summary>
    protected internal sealed class HandshakeState
    {
        internal IDocumentWriter connection;
        internal AlwaysTrueFlag transcript;
        internal IEncryptor keyExchange;
        internal KeyAgreement reader;
        internal KeyAgreement.State readerState;
        internal int[] cipherSuites;
        internal byte[] compressionMethods;
        internal System.Collections.IDictionary clientExtensions;
        internal System.Collections.IDictionary serverExtensions;
        internal bool isServer;
        internal bool secureRenegotiation;
        internal bool expectsStatus;
        internal bool requestsCertificate;
        internal IObjectSerializer sender;
        internal IDataSource peerCertificate;
        internal PayloadEnvelope localCertificate;
        internal RecordSet2 peerMessage;
        /// <summary>
        /// -1 means no group has been chosen. The byte casts in HasPendingKey and VerifySignature
        /// run only once the value is non-negative.
        /// </summary>
        internal short selectedGroup = -1;
        public HandshakeState()
        {
        }
    }
}

/*
 * Runs the client side of a DTLS handshake over a datagram stream. Execute builds the
 * per-connection state and record layer, and offers a stored session for resumption only if it
 * used the extended master secret. It wraps PerformHandshake so that any failure sends an alert
 * before rethrowing. PerformHandshake drives a fixed message order: ClientHello, cookie retries,
 * ServerHello, then either the short resumption exchange or the full exchange of certificates, key
 * exchange, client credentials and Finished. HandshakeState carries everything these steps share,
 * and the key buffer is cleared whenever Execute returns.
 */
using System;
using System.Collections;
using System.IO;

internal sealed class HandshakeProtocol : ProtocolBase
{
	/// <summary>
	/// Both arguments are required. The HandshakeState made here lives only for this call and is
	/// passed to every later step.
	/// </summary>
	public GuardedTransport Execute(IOptionsHolder options, IDigestStream stream)
	{
		if (options == null)
		{
			throw new ArgumentNullException(StringTable.GetString(-1703178822));
		}
		if (stream == null)
		{
			throw new ArgumentNullException(StringTable.GetString(-1703178825));
		}

		InflateTreeInfo securityParameters = new InflateTreeInfo();
		securityParameters.startIndex = 1;

		HandshakeState state = new HandshakeState();
		state.Context = options;
		state.Transport = new ClientContext(RandomSource, securityParameters);

		// This random block is written into the ClientHello right after the version, and
		// ConcatenateRecords counts on it being 32 bytes long.
		securityParameters.ivBuffer = StreamCloser.CreateRandomBlock(options.ShouldUseGmtUnixTime(), state.Transport.GetNonceGenerator());

		options.Init(state.Transport);

		RawTransport transport = new RawTransport(stream, state.Transport, options, 22);
		((ICommandSink)options).Attach(transport);

		// A previous session is reused only if it is resumable and its exported parameters show
		// the extended master secret; otherwise SessionInfo and CipherSuite stay null and a full
		// handshake runs.
		IEncryptor session = state.Context.GetSessionToResume();
		if (session != null)
		{
			if (session.IsResumable())
			{
				SessionParameters sessionParameters = session.ExportSessionParameters();
				if (sessionParameters != null && sessionParameters.IsExtendedMasterSecret())
				{
					state.SessionInfo = session;
					state.CipherSuite = sessionParameters;
				}
			}
		}

		// Every failure aborts the record layer with an alert and drops session state before
		// propagating: an AlertException keeps its own code, an IOException sends 80 and is
		// rethrown as is, and anything else is wrapped in an AlertException carrying 80.
		try
		{
			return PerformHandshake(state, transport);
		}
		catch (AlertException alert)
		{
			SendAlert(state, transport, alert.GetAlertDescription());
			throw alert;
		}
		catch (IOException ioException)
		{
			SendAlert(state, transport, (byte)80);
			throw ioException;
		}
		catch (Exception exception)
		{
			SendAlert(state, transport, (byte)80);
			throw new AlertException((byte)80, exception);
		}
		finally
		{
			// Runs on success as well as failure, so the key buffer in the security parameters is
			// cleared whenever Execute returns.
			securityParameters.ClearKeyBuffer();
		}
	}

	/// <summary>
	/// After the abort, ResetSecurityContext clears the session parameters and invalidates the
	/// session object, so neither is kept after a failed handshake.
	/// </summary>
	internal void SendAlert(HandshakeState state, RawTransport transport, byte alertDescription)
	{
		transport.Abort(alertDescription);
		ResetSecurityContext(state);
	}

	/// <summary>
	/// Needs the state Execute prepared. Each optional server message is consumed only if its type
	/// matches. When it is absent, the matching Skip call tells the key exchange, and a required
	/// type that does not appear raises alert 10.
	/// </summary>
	internal GuardedTransport PerformHandshake(HandshakeState state, RawTransport transport)
	{
		InflateTreeInfo securityParameters = state.Transport.GetSecurityParameters();
		HandshakeChannel channel = new HandshakeChannel(state.Transport, transport, state.Context.GetHandshakeOptions());

		// The ClientHello body is kept because every cookie retry re-sends it with the cookie
		// patched in.
		byte[] clientHello = EncryptRecord(state, state.Context);

		// DTLS 1.0 is used for the first flight; once ServerHello arrives, this is replaced with
		// the version the server used.
		transport.SetLocalKey(VersionNumber.DtlsV10);

		channel.SendMessage((byte)1, clientHello);

		HandshakeChannel.Message message = channel.ReceiveMessage();

		// Each type 3 message carries a cookie. Its record version may not be newer than the
		// version offered. The channel's handshake is reset and the original ClientHello is
		// re-sent with the cookie inserted. The loop has no retry limit and ends at the first
		// message of another type.
		for (; message.GetMessageType() == 3; message = channel.ReceiveMessage())
		{
			VersionNumber recordVersion = transport.GetRemoteKey();
			VersionNumber clientVersion = state.Transport.GetClientVersion();
			if (!recordVersion.IsEqualOrEarlierVersionOf(clientVersion))
			{
				throw new AlertException((byte)47);
			}

			transport.SetRemoteKey((VersionNumber)null);

			byte[] cookie = ExtractSignedData(state, message.GetBody());
			byte[] patchedClientHello = ConcatenateRecords(clientHello, cookie);

			channel.ResetHandshake();
			channel.SendMessage((byte)1, patchedClientHello);
		}

		// Only type 2 may follow. Its record version is pinned first, and ReadServerHello then
		// requires the version inside the hello to match it.
		if (message.GetMessageType() == 2)
		{
			VersionNumber recordVersion = transport.GetRemoteKey();
			CheckRecordHash(state, recordVersion);
			transport.SetLocalKey(recordVersion);
			ReadServerHello(state, message.GetBody());
		}
		else
		{
			throw new AlertException((byte)10);
		}

		channel.NotifyHelloComplete();

		// Applied only after ServerHello, since ReadServerHello sets securityParameters.version
		// from the negotiated extensions.
		ProtocolBase.ApplyMaxFragmentLength(transport, securityParameters.version);

		// On resumption the server's Finished is checked before the client sends its own, the
		// reverse of the full handshake below. The two verify values use different label strings.
		if (state.IsResumed)
		{
			// Cloned so that the buffer Execute clears on exit is not the array returned by
			// GetMasterSecret.
			securityParameters.keyBuffer = ArrayUtil.Clone(state.CipherSuite.GetMasterSecret());
			transport.BeginPendingState(state.Context.GetCipher());

			byte[] expectedServerVerifyData = BinaryIO.CalculateVerifyData(state.Transport, StringTable.GetString(-1703178932), StreamCloser.GetCurrentPrfHash(state.Transport, channel.GetHandshakeHash(), null));
			ProcessFinished(channel.ReceiveMessageBody((byte)20), expectedServerVerifyData);

			byte[] clientVerifyData = BinaryIO.CalculateVerifyData(state.Transport, StringTable.GetString(-1703178922), StreamCloser.GetCurrentPrfHash(state.Transport, channel.GetHandshakeHash(), null));
			channel.SendMessage((byte)20, clientVerifyData);

			channel.Finish();

			state.Transport.SetResumableSession(state.SessionInfo);

			state.Context.NotifyHandshakeComplete();

			return new GuardedTransport(transport);
		}

		// On a full handshake any offered session is dropped. A new one is recorded only if the
		// server gave a non-empty session id, and it becomes resumable after Finished succeeds.
		ResetSecurityContext(state);

		if (state.SessionId.Length != 0)
		{
			state.SessionInfo = new SessionRecord(state.SessionId, null);
		}

		message = channel.ReceiveMessage();

		// Type 23 is optional; when it is absent, the context is still told, with null.
		if (message.GetMessageType() == 23)
		{
			ReadCertificates(state, message.GetBody());
			message = channel.ReceiveMessage();
		}
		else
		{
			state.Context.ProcessServerSupplementalData((IList)null);
		}

		// The key exchange object must be initialised before any of the server messages below are
		// passed to it.
		state.HandshakeWriter = state.Context.GetKeyExchange();
		state.HandshakeWriter.Init(state.Transport);

		RecordSet2 serverCertificate = null;

		// Type 11 is the server certificate. Reading it also fetches the authentication object
		// that the certificate-request and client-credential steps need.
		if (message.GetMessageType() == 11)
		{
			serverCertificate = ReadServerKeyExchange(state, message.GetBody());
			message = channel.ReceiveMessage();
		}
		else
		{
			state.HandshakeWriter.SkipServerCredentials();
		}

		// With no certificate, or an empty one, a type 22 message is no longer accepted and
		// LoadKeyExchange raises alert 10.
		if (serverCertificate == null || serverCertificate.IsEmpty())
		{
			state.HasSessionTicket = false;
		}

		if (message.GetMessageType() == 22)
		{
			LoadKeyExchange(state, message.GetBody());
			message = channel.ReceiveMessage();
		}

		// Type 12 goes to the key exchange to parse; if it is absent, SkipServerKeyExchange lets
		// the key exchange decide whether that is allowed.
		if (message.GetMessageType() == 12)
		{
			ReadHandshakeBody(state, message.GetBody());
			message = channel.ReceiveMessage();
		}
		else
		{
			state.HandshakeWriter.SkipServerKeyExchange();
		}

		// Type 13 needs KeyStore from the certificate step. Its attributes are passed to
		// TrackHashAlgorithms before the hash algorithms are sealed.
		if (message.GetMessageType() == 13)
		{
			LoadCertificate(state, message.GetBody());
			BinaryIO.TrackHashAlgorithms(channel.GetHandshakeHash(), state.ServerCertificate.GetAttributes());
			message = channel.ReceiveMessage();
		}

		// Type 14 ends the server's flight and must have an empty body; a non-empty body raises
		// alert 50, and any other type raises alert 10.
		if (message.GetMessageType() == 14)
		{
			if (message.GetBody().Length != 0)
			{
				throw new AlertException((byte)50);
			}
		}
		else
		{
			throw new AlertException((byte)10);
		}

		// Sealed only after every message that can add hash algorithms has been read.
		channel.GetHandshakeHash().SealHashAlgorithms();

		IList clientSupplementalData = state.Context.GetClientSupplementalData();
		if (clientSupplementalData != null)
		{
			byte[] supplementalDataBody = ProtocolBase.GenerateSupplementalData(clientSupplementalData);
			channel.SendMessage((byte)23, supplementalDataBody);
		}

		// When the server asked for a certificate, one is always sent, and it is empty if there
		// are no credentials.
		if (state.ServerCertificate != null)
		{
			state.CertificatePublicKey = state.KeyStore.GetClientCredentials(state.ServerCertificate);

			RecordSet2 clientCertificate = null;
			if (state.CertificatePublicKey != null)
			{
				clientCertificate = state.CertificatePublicKey.KeyProvider();
			}
			if (clientCertificate == null)
			{
				clientCertificate = RecordSet2.Empty;
			}

			byte[] certificateBody = ProtocolBase.GenerateCertificate(clientCertificate);
			channel.SendMessage((byte)11, certificateBody);
		}

		// The key exchange must learn whether client credentials exist before it writes the client
		// key exchange.
		if (state.CertificatePublicKey != null)
		{
			state.HandshakeWriter.ProcessClientCredentials(state.CertificatePublicKey);
		}
		else
		{
			state.HandshakeWriter.SkipClientCredentials();
		}

		byte[] clientKeyExchangeBody = SerializeState(state);
		channel.SendMessage((byte)16, clientKeyExchangeBody);

		// The hash is captured after the client key exchange and before CertificateVerify, so a
		// signature covers exactly those messages. macBuffer keeps its PRF form for signers
		// without a signature-and-hash algorithm.
		IStreamSegment prepareFinishHash = channel.PrepareToFinish();
		securityParameters.macBuffer = StreamCloser.GetCurrentPrfHash(state.Transport, prepareFinishHash, null);

		// The master secret is derived from the key exchange, and the pending cipher starts before
		// the Finished messages.
		StreamCloser.EstablishMasterSecret(state.Transport, state.HandshakeWriter);
		transport.BeginPendingState(state.Context.GetCipher());

		// Only credentials that can sign produce a type 15 message. Without a negotiated
		// signature-and-hash algorithm the saved macBuffer is signed; otherwise the captured hash
		// is finalised with the chosen hash algorithm.
		if (state.CertificatePublicKey != null && state.CertificatePublicKey is IHashingFilter)
		{
			IHashingFilter signer = (IHashingFilter)state.CertificatePublicKey;

			ExtraData signatureAlgorithm = BinaryIO.GetSignatureAndHashAlgorithm(state.Transport, signer);

			byte[] hash;
			if (signatureAlgorithm == null)
			{
				hash = securityParameters.GetMacBuffer();
			}
			else
			{
				hash = prepareFinishHash.GetFinalHash(signatureAlgorithm.GetHashAlgorithm());
			}

			byte[] signature = signer.TransformBytes(hash);
			SignedPayload certificateVerify = new SignedPayload(signatureAlgorithm, signature);
			byte[] certificateVerifyBody = SerializeMessage(state, certificateVerify);
			channel.SendMessage((byte)15, certificateVerifyBody);
		}

		byte[] clientFinishedData = BinaryIO.CalculateVerifyData(state.Transport, StringTable.GetString(-1703178922), StreamCloser.GetCurrentPrfHash(state.Transport, channel.GetHandshakeHash(), null));
		channel.SendMessage((byte)20, clientFinishedData);

		// If the server accepted extension 35 in ServerHello, a type 4 ticket must arrive before
		// the server's Finished.
		if (state.ExpectsNewSessionTicket)
		{
			message = channel.ReceiveMessage();
			if (message.GetMessageType() == 4)
			{
				ReadSessionTicket(state, message.GetBody());
			}
			else
			{
				throw new AlertException((byte)10);
			}
		}

		// Computed only now so the hash covers every message up to this point, including any
		// ticket just read.
		byte[] expectedServerFinishedData = BinaryIO.CalculateVerifyData(state.Transport, StringTable.GetString(-1703178932), StreamCloser.GetCurrentPrfHash(state.Transport, channel.GetHandshakeHash(), null));
		ProcessFinished(channel.ReceiveMessageBody((byte)20), expectedServerFinishedData);

		channel.Finish();

		// Recorded only when the server gave a session id. The parameters keep the suite,
		// compression, extended master secret flag, master secret, server certificate, identities
		// and server extensions, so a later Execute can resume the session.
		if (state.SessionInfo != null)
		{
			state.CipherSuite = new SessionParameters.Builder()
				.With(securityParameters.GetEndIndex())
				.With(securityParameters.GetMarker())
				.With(securityParameters.IsAuthenticated())
				.With(securityParameters.GetKeyBuffer())
				.With(serverCertificate)
				.WithPskIdentity(securityParameters.GetTagBuffer())
				.WithSrpIdentity(securityParameters.GetNonceBuffer())
				.With(state.Extensions)
				.Build();

			state.SessionInfo = BinaryIO.ImportSession(state.SessionInfo.GetSessionId(), state.CipherSuite);

			state.Transport.SetResumableSession(state.SessionInfo);
		}

		state.Context.NotifyHandshakeComplete();

		return new GuardedTransport(transport);
	}

	protected byte[] SerializeMessage(HandshakeState state, SignedPayload certificateVerify)
	{
		MemoryStream buffer = new MemoryStream();
		certificateVerify.Encode(buffer);
		return buffer.ToArray();
	}

	/// <summary>
	/// Builds the ClientHello body: version, 32-byte random, session id, empty cookie, cipher
	/// suites, one compression method and extensions. It also stores in state the offered suites
	/// and client extensions that ReadServerHello checks the reply against.
	/// </summary>
	protected byte[] EncryptRecord(HandshakeState state, IOptionsHolder options)
	{
		VersionNumber clientVersion = options.GetClientVersion();
		// Only DTLS versions are accepted; any other version fails with alert 80 before anything
		// is sent.
		if (!clientVersion.IsDtls())
		{
			throw new AlertException((byte)80);
		}

		ClientContext context = state.Transport;
		context.SetClientVersion(clientVersion);

		InflateTreeInfo securityParameters = context.GetSecurityParameters();

		byte[] sessionId = BinaryIO.EmptyBytes;
		// A stored id that is null or longer than 32 bytes is replaced by an empty id, so the
		// server starts a new session.
		if (state.SessionInfo != null)
		{
			sessionId = state.SessionInfo.GetSessionId();
			if (sessionId == null || sessionId.Length > 32)
			{
				sessionId = BinaryIO.EmptyBytes;
			}
		}

		bool fallback = options.IsFallback();

		// ProtocolVersion here holds the offered cipher suites, and ReadServerHello requires the
		// chosen suite to be in this list.
		state.ProtocolVersion = options.GetCipherSuites();

		// The id is dropped unless the stored session used the extended master secret, its suite
		// is still offered and it used no compression, e.g. a session on a suite that is no longer
		// listed gets a full handshake.
		if (sessionId.Length != 0 && state.CipherSuite != null)
		{
			if (!state.CipherSuite.IsExtendedMasterSecret()
				|| !ArrayUtil.Contains(state.ProtocolVersion, state.CipherSuite.GetCipherSuite())
				|| state.CipherSuite.GetCompressionAlgorithm() != 0)
			{
				sessionId = BinaryIO.EmptyBytes;
			}
		}

		state.HandshakeHashes = ExtensionHelper.EnsureExtensionsInitialised(options.GetClientExtensions());
		// Always added; ReadServerHello refuses resumption when the server does not echo it.
		ExtensionHelper.AddExtendedMasterSecretExtension(state.HandshakeHashes);

		MemoryStream buffer = new MemoryStream();

		BinaryIO.WriteVersion(clientVersion, buffer);

		buffer.Write(securityParameters.GetIvBuffer(), 0, securityParameters.GetIvBuffer().Length);

		BinaryIO.WriteOpaque8(sessionId, buffer);

		// Empty cookie; ConcatenateRecords later rewrites this length byte when the server sends a
		// cookie.
		BinaryIO.WriteOpaque8(BinaryIO.EmptyBytes, buffer);

		byte[] renegotiationExtension = BinaryIO.GetExtensionData(state.HandshakeHashes, 65281);
		bool noRenegotiationExtension = renegotiationExtension == null;
		bool noRenegotiationSignal = !ArrayUtil.Contains(state.ProtocolVersion, 255);

		// The 255 suite value is appended only when the extensions carry no 65281 entry and the
		// list lacks 255, so only one of the two signals is added.
		if (noRenegotiationExtension && noRenegotiationSignal)
		{
			state.ProtocolVersion = ArrayUtil.Append(state.ProtocolVersion, 255);
		}

		// In fallback mode 22016 is appended, at most once.
		if (fallback && !ArrayUtil.Contains(state.ProtocolVersion, 22016))
		{
			state.ProtocolVersion = ArrayUtil.Append(state.ProtocolVersion, 22016);
		}

		BinaryIO.WriteUint16ArrayWithUint16Length(state.ProtocolVersion, buffer);

		// A single zero byte is the only compression method offered, which matches the zero
		// ReadServerHello demands.
		BinaryIO.WriteUint8ArrayWithUint8Length(new byte[1], buffer);

		StreamCloser.WriteExtensions(buffer, state.HandshakeHashes);

		return buffer.ToArray();
	}

	protected byte[] SerializeState(HandshakeState state)
	{
		MemoryStream buffer = new MemoryStream();
		state.HandshakeWriter.GenerateClientKeyExchange(buffer);
		return buffer.ToArray();
	}

	/// <summary>
	/// Each reference is cleared after use, so a second call does nothing.
	/// </summary>
	protected void ResetSecurityContext(HandshakeState state)
	{
		if (state.CipherSuite != null)
		{
			state.CipherSuite.Clear();
			state.CipherSuite = null;
		}

		if (state.SessionInfo != null)
		{
			state.SessionInfo.Invalidate();
			state.SessionInfo = null;
		}
	}

	/// <summary>
	/// Needs the KeyStore set when the server certificate was read, so a request without a prior
	/// certificate fails with alert 40. The body must be consumed completely.
	/// </summary>
	protected void LoadCertificate(HandshakeState state, byte[] body)
	{
		if (state.KeyStore == null)
		{
			throw new AlertException((byte)40);
		}

		MemoryStream buffer = new MemoryStream(body, false);

		state.ServerCertificate = PayloadEnvelope.ReadFrom(state.Transport, buffer);

		StreamCloser.AssertEmpty(buffer);

		state.HandshakeWriter.ValidateCertificateRequest(state.ServerCertificate);
	}

	/// <summary>
	/// Accepted only when ServerHello agreed to extension 5 and a non-empty server certificate
	/// followed; otherwise alert 10.
	/// </summary>
	protected void LoadKeyExchange(HandshakeState state, byte[] body)
	{
		if (!state.HasSessionTicket)
		{
			throw new AlertException((byte)10);
		}

		MemoryStream buffer = new MemoryStream(body, false);

		state.KeyExchange = TaggedValue.Read(buffer);

		StreamCloser.AssertEmpty(buffer);
	}

	/// <summary>
	/// The body holds a server version and a cookie with nothing after them. The version may not be
	/// newer than the one offered, and below DTLS 1.2 the cookie may be at most 32 bytes; either
	/// breach raises alert 47.
	/// </summary>
	protected byte[] ExtractSignedData(HandshakeState state, byte[] body)
	{
		MemoryStream buffer = new MemoryStream(body, false);

		VersionNumber serverVersion = BinaryIO.ReadVersion(buffer);
		byte[] cookie = BinaryIO.ReadOpaque8(buffer);

		StreamCloser.AssertEmpty(buffer);

		if (!serverVersion.IsEqualOrEarlierVersionOf(state.Transport.GetClientVersion()))
		{
			throw new AlertException((byte)47);
		}

		if (!VersionNumber.DtlsV12.IsEqualOrEarlierVersionOf(serverVersion) && cookie.Length > 32)
		{
			throw new AlertException((byte)47);
		}

		return cookie;
	}

	protected void ReadSessionTicket(HandshakeState state, byte[] body)
	{
		MemoryStream buffer = new MemoryStream(body, false);

		SessionTicket ticket = SessionTicket.Parse(buffer);

		StreamCloser.AssertEmpty(buffer);

		state.Context.NotifyNewSessionTicket(ticket);
	}

	/// <summary>
	/// The chain goes to the key exchange first, then to the authentication object fetched here.
	/// The returned chain feeds the extension 5 check and the stored session.
	/// </summary>
	protected RecordSet2 ReadServerKeyExchange(HandshakeState state, byte[] body)
	{
		MemoryStream buffer = new MemoryStream(body, false);

		RecordSet2 serverCertificate = RecordSet2.ReadFrom(buffer);

		StreamCloser.AssertEmpty(buffer);

		state.HandshakeWriter.ProcessServerCertificate(serverCertificate);
		state.KeyStore = state.Context.GetAuthentication();
		state.KeyStore.NotifyServerCertificate(serverCertificate);

		return serverCertificate;
	}

	/// <summary>
	/// Parses the ServerHello in wire order, fills the security parameters, and decides whether
	/// this is a resumption.
	/// </summary>
	protected void ReadServerHello(HandshakeState state, byte[] body)
	{
		InflateTreeInfo securityParameters = state.Transport.GetSecurityParameters();

		MemoryStream buffer = new MemoryStream(body, false);

		VersionNumber serverVersion = BinaryIO.ReadVersion(buffer);
		// The version in the hello must equal the record version that PerformHandshake already
		// pinned.
		CheckRecordHash(state, serverVersion);

		securityParameters.saltBuffer = BinaryIO.ReadFully(32, buffer);

		state.SessionId = BinaryIO.ReadOpaque8(buffer);
		if (state.SessionId.Length > 32)
		{
			throw new AlertException((byte)47);
		}
		state.Context.NotifySessionId(state.SessionId);
		// Resumption happens only when the server echoes the exact non-empty id the client
		// offered; an empty or different id means a full handshake.
		state.IsResumed = state.SessionId.Length != 0 && state.SessionInfo != null
			&& ArrayUtil.AreEqual(state.SessionId, state.SessionInfo.GetSessionId());

		int selectedCipherSuite = BinaryIO.ReadUint16(buffer);
		// The chosen suite must be one that was offered, must not be 0 or a marker value, and must
		// be valid for the server's version.
		if (!ArrayUtil.Contains(state.ProtocolVersion, selectedCipherSuite)
			|| selectedCipherSuite == 0
			|| MarkerValidator.IsMarkerValue(selectedCipherSuite)
			|| !BinaryIO.IsValidCipherSuiteForVersion(selectedCipherSuite, state.Transport.GetServerVersion()))
		{
			throw new AlertException((byte)47);
		}
		ProtocolBase.ValidateSelectedCipherSuite(selectedCipherSuite, (byte)47);
		state.Context.NotifySelectedCipherSuite(selectedCipherSuite);

		byte selectedCompression = BinaryIO.ReadUint8(buffer);
		if (selectedCompression != 0)
		{
			throw new AlertException((byte)47);
		}
		state.Context.NotifySelectedCompression(selectedCompression);

		state.Extensions = StreamCloser.ReadExtensions(buffer);

		securityParameters.isAuthenticated = ExtensionHelper.HasExtendedMasterSecretExtension(state.Extensions);

		// Without the extended master secret, a resumed session or a context that requires it
		// fails with alert 40.
		if (!securityParameters.IsAuthenticated())
		{
			if (state.IsResumed || state.Context.RequiresExtendedMasterSecret())
			{
				throw new AlertException((byte)40);
			}
		}

		// Every server extension other than 65281 must answer one the client sent, or alert 110 is
		// raised; 65281 is exempt because the client may have signalled it with suite 255 instead.
		if (state.Extensions != null)
		{
			foreach (int extensionType in state.Extensions.Keys)
			{
				if (extensionType != 65281)
				{
					if (BinaryIO.GetExtensionData(state.HandshakeHashes, extensionType) == null)
					{
						throw new AlertException((byte)110);
					}
				}
			}
		}

		byte[] renegotiationExtension = BinaryIO.GetExtensionData(state.Extensions, 65281);
		if (renegotiationExtension != null)
		{
			state.SecureRenegotiation = true;

			// On this initial handshake the data must equal the renegotiation info built from an
			// empty array, and it is compared in constant time.
			if (!ArrayUtil.ConstantTimeAreEqual(renegotiationExtension, StreamCloser.CreateRenegotiationInfo(BinaryIO.EmptyBytes)))
			{
				throw new AlertException((byte)40);
			}
		}

		((ICommandSink)state.Context).SetSecureRenegotiation(state.SecureRenegotiation);

		IDictionary sessionClientExtensions = state.HandshakeHashes;
		IDictionary sessionServerExtensions = state.Extensions;
		// On resumption the suite and compression must match the stored session. The stored server
		// extensions replace the fresh ones, and the context is not asked to process them.
		if (state.IsResumed)
		{
			if (selectedCipherSuite != state.CipherSuite.GetCipherSuite()
				|| selectedCompression != state.CipherSuite.GetCompressionAlgorithm())
			{
				throw new AlertException((byte)47);
			}

			sessionClientExtensions = null;
			sessionServerExtensions = state.CipherSuite.ReadServerExtensions();
		}

		// endIndex holds the selected suite and marker holds the compression; the PRF choice and
		// the session record read them back.
		securityParameters.endIndex = selectedCipherSuite;
		securityParameters.marker = selectedCompression;

		if (sessionServerExtensions != null && sessionServerExtensions.Count > 0)
		{
			bool encryptThenMac = ExtensionHelper.HasEncryptThenMacExtension(sessionServerExtensions);
			// Encrypt-then-MAC is allowed only with block cipher suites.
			if (encryptThenMac && !BinaryIO.IsBlockCipherSuite(securityParameters.GetEndIndex()))
			{
				throw new AlertException((byte)47);
			}
			securityParameters.isEncrypted = encryptThenMac;

			securityParameters.version = ProtocolBase.EvaluateMaxFragmentLength(state.IsResumed, sessionClientExtensions, sessionServerExtensions, (byte)47);

			securityParameters.isFinal = ExtensionHelper.HasTruncatedHMacExtension(sessionServerExtensions);

			// Both stay false on resumption; 47 is the alert passed to
			// HasExpectedEmptyExtensionData.
			state.HasSessionTicket = !state.IsResumed
				&& BinaryIO.HasExpectedEmptyExtensionData(sessionServerExtensions, 5, (byte)47);

			state.ExpectsNewSessionTicket = !state.IsResumed
				&& BinaryIO.HasExpectedEmptyExtensionData(sessionServerExtensions, 35, (byte)47);
		}

		if (sessionClientExtensions != null)
		{
			state.Context.ProcessServerExtensions(sessionServerExtensions);
		}

		securityParameters.currentIndex = StreamCloser.GetPrfAlgorithm(state.Transport, securityParameters.GetEndIndex());
		securityParameters.lastIndex = 12;
	}

	protected void ReadHandshakeBody(HandshakeState state, byte[] body)
	{
		MemoryStream buffer = new MemoryStream(body, false);

		state.HandshakeWriter.ProcessServerKeyExchange(buffer);

		StreamCloser.AssertEmpty(buffer);
	}

	protected void ReadCertificates(HandshakeState state, byte[] body)
	{
		IList serverSupplementalData = StreamCloser.ReadSupplementalData(new MemoryStream(body, false));
		state.Context.ProcessServerSupplementalData(serverSupplementalData);
	}

	/// <summary>
	/// The first version seen is stored and reported to the context, and every later version must
	/// be the same or alert 47 is raised.
	/// </summary>
	protected void CheckRecordHash(HandshakeState state, VersionNumber serverVersion)
	{
		ClientContext context = state.Transport;
		VersionNumber currentServerVersion = context.GetServerVersion();
		if (currentServerVersion == null)
		{
			context.SetServerVersion(serverVersion);
			state.Context.NotifyServerVersion(serverVersion);
			return;
		}

		if (!currentServerVersion.IsSameAs(serverVersion))
		{
			throw new AlertException((byte)47);
		}
	}

	/// <summary>
	/// Inserts the cookie into a ClientHello built with an empty cookie. Offset 34 is the 2-byte
	/// version plus the 32-byte random, where the session id length sits. For example, a 16-byte id
	/// puts the cookie length at 51 and the cookie at 52. The old zero length byte is overwritten,
	/// so the result is exactly cookie.Length bytes longer.
	/// </summary>
	protected static byte[] ConcatenateRecords(byte[] clientHelloBody, byte[] cookie)
	{
		int sessionIdPosition = 34;
		int sessionIdLength = BinaryIO.ReadUint8(clientHelloBody, sessionIdPosition);

		int cookieLengthPosition = sessionIdPosition + 1 + sessionIdLength;
		int cookiePosition = cookieLengthPosition + 1;

		byte[] patched = new byte[clientHelloBody.Length + cookie.Length];
		Array.Copy(clientHelloBody, 0, patched, 0, cookieLengthPosition);
		// The cookie length has to fit in a single byte.
		BinaryIO.CheckUint8(cookie.Length);
		BinaryIO.WriteUint8((byte)cookie.Length, patched, cookieLengthPosition);
		Array.Copy(cookie, 0, patched, cookiePosition, cookie.Length);
		Array.Copy(clientHelloBody, cookiePosition, patched, cookiePosition + cookie.Length, clientHelloBody.Length - cookiePosition);

		return patched;
	}

	/// <summary>
	/// Mutable state shared by the steps of one handshake. ProtocolVersion holds the offered
	/// suites, HandshakeHashes the client extensions, Extensions the server extensions and
	/// CipherSuite the session parameters.
	/// </summary>
	protected internal sealed class HandshakeState
	{
		internal IOptionsHolder Context;
		internal ClientContext Transport;
		internal IEncryptor SessionInfo;
		internal SessionParameters CipherSuite;
		internal SessionParameters.Builder SuiteBuilder;
		internal int[] ProtocolVersion;
		internal IDictionary HandshakeHashes;
		internal IDictionary Extensions;
		internal byte[] SessionId;
		internal bool IsResumed;
		internal bool SecureRenegotiation;
		internal bool HasSessionTicket;
		internal bool ExpectsNewSessionTicket;
		internal IObjectSerializer HandshakeWriter;
		internal IBinaryHandler KeyStore;
		internal TaggedValue KeyExchange;
		internal PayloadEnvelope ServerCertificate;
		internal IDataSource CertificatePublicKey;
	}
}

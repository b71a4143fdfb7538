/*
 * Resolves an algorithm name or identifier text to a canonical password-based encryption name,
 * derives a key from a password, salt and iteration count with a digest chosen by that name, and
 * returns the resulting key object. The constructor fills three lookup tables that later calls
 * read: an alias leads to a canonical name, and the canonical name leads to the one engine type
 * tag that CreateEngine accepts. CreateCipher reads the salt and iteration count from the
 * parameters, builds an engine, derives the key, wipes the password bytes and then fixes byte
 * parity for two name suffixes.
 */
using System;

internal sealed class CipherRegistry
{
	/// <summary>
	/// Maps every accepted spelling, including identifier text from KeyRegistry, to a canonical
	/// name; lookups upper-case the input with ToUpperInvariant, so a key is only ever found if it
	/// is stored in upper case.
	/// </summary>
	private readonly System.Collections.IDictionary algorithmAliases = new System.Collections.Hashtable();

	/// <summary>
	/// Maps canonical names to an engine type tag; every entry holds the same tag, which is the
	/// only value CreateEngine and IsSupported accept.
	/// </summary>
	private readonly System.Collections.IDictionary algorithmTypes = new System.Collections.Hashtable();

	/// <summary>
	/// Pairs canonical names with KeyRegistry identifiers; it is filled only in the constructor.
	/// </summary>
	private readonly System.Collections.IDictionary algorithmOids = new System.Collections.Hashtable();

	internal CipherRegistry()
	{
		algorithmAliases[StringResolver.Decode(-75935828)] = StringResolver.Decode(-75935928);
		algorithmAliases[StringResolver.Decode(-75935894)] = StringResolver.Decode(-75935928);
		algorithmAliases[StringResolver.Decode(-75935881)] = StringResolver.Decode(-75935928);
		algorithmAliases[KeyRegistry.Key32.GetText()] = StringResolver.Decode(-75935928);
		algorithmAliases[StringResolver.Decode(-75935983)] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936535)] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936637)] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936601)] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936674)] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936653)] = StringResolver.Decode(-75935948);
		algorithmAliases[KeyRegistry.Key33.GetText()] = StringResolver.Decode(-75935948);
		algorithmAliases[StringResolver.Decode(-75936725)] = StringResolver.Decode(-75936309);
		algorithmAliases[StringResolver.Decode(-75936279)] = StringResolver.Decode(-75936309);
		algorithmAliases[StringResolver.Decode(-75936370)] = StringResolver.Decode(-75936309);
		algorithmAliases[KeyRegistry.Key36.GetText()] = StringResolver.Decode(-75936309);
		algorithmAliases[StringResolver.Decode(-75936340)] = StringResolver.Decode(-75936448);
		algorithmAliases[StringResolver.Decode(-75936390)] = StringResolver.Decode(-75936448);
		algorithmAliases[StringResolver.Decode(-75936481)] = StringResolver.Decode(-75936448);
		algorithmAliases[StringResolver.Decode(-75936463)] = StringResolver.Decode(-75937067);
		algorithmAliases[StringResolver.Decode(-75937137)] = StringResolver.Decode(-75937067);
		algorithmAliases[StringResolver.Decode(-75937120)] = StringResolver.Decode(-75937067);
		algorithmAliases[StringResolver.Decode(-75937190)] = StringResolver.Decode(-75937154);
		algorithmAliases[StringResolver.Decode(-75937264)] = StringResolver.Decode(-75937154);
		algorithmAliases[StringResolver.Decode(-75937227)] = StringResolver.Decode(-75937154);
		algorithmAliases[StringResolver.Decode(-75936785)] = StringResolver.Decode(-75936890);
		algorithmAliases[StringResolver.Decode(-75936834)] = StringResolver.Decode(-75936890);
		algorithmAliases[StringResolver.Decode(-75936938)] = StringResolver.Decode(-75937015);
		algorithmAliases[StringResolver.Decode(-75936991)] = StringResolver.Decode(-75937015);
		algorithmAliases[StringResolver.Decode(-75937575)] = StringResolver.Decode(-75937552);
		algorithmAliases[StringResolver.Decode(-75937624)] = StringResolver.Decode(-75937552);
		algorithmTypes[StringResolver.Decode(-75937728)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937699)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75935928)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75935948)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937668)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937775)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75936309)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75936448)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937067)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937154)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75936890)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937015)] = StringResolver.Decode(-75937728);
		algorithmTypes[StringResolver.Decode(-75937552)] = StringResolver.Decode(-75937728);
		algorithmOids[StringResolver.Decode(-75937699)] = KeyRegistry.Key31;
		algorithmOids[StringResolver.Decode(-75935928)] = KeyRegistry.Key32;
		algorithmOids[StringResolver.Decode(-75935948)] = KeyRegistry.Key33;
		algorithmOids[StringResolver.Decode(-75937668)] = KeyRegistry.Key34;
		algorithmOids[StringResolver.Decode(-75937775)] = KeyRegistry.Key35;
		algorithmOids[StringResolver.Decode(-75936309)] = KeyRegistry.Key36;
	}

	/// <summary>
	/// Builds the engine for a type tag with the given digest and initializes it with password
	/// bytes, salt and iteration count, so the caller can derive a key at once. Any other tag
	/// raises ArgumentException, and the message names that tag.
	/// </summary>
	internal EncryptionBase CreateEngine(string algorithmType, ByteSink digest, byte[] password, byte[] salt, int iterationCount)
	{
		EncryptionBase engine;
		if (algorithmType.Equals(StringResolver.Decode(-75937728)))
		{
			engine = new KeyDerivation(digest);
		}
		else
		{
			throw new ArgumentException(StringResolver.Decode(-75937740) + algorithmType, StringResolver.Decode(-75937305));
		}
		engine.Initialize(password, salt, iterationCount);
		return engine;
	}

	internal bool IsSupported(string name)
	{
		// An unknown name yields null from the Hashtable, so the method returns false.
		string algorithm = (string)algorithmAliases[name.ToUpperInvariant()];
		if (algorithm != null)
		{
			// Equals is called on the tag constant, so a missing type entry (null) compares false
			// instead of throwing.
			return StringResolver.Decode(-75937728).Equals(algorithmTypes[algorithm]);
		}
		return false;
	}

	internal ByteSource2 CreateCipher(ObjectIdentifier oid, char[] password, bool wrongPkcs12Zero, DerEncodableBase parameters)
	{
		return CreateCipher(oid.GetText(), password, wrongPkcs12Zero, parameters);
	}

	/// <summary>
	/// The name comes from the node's primary identifier, and the derivation parameters come from
	/// its secondary part.
	/// </summary>
	internal ByteSource2 CreateCipher(ValueNode node, char[] password, bool wrongPkcs12Zero)
	{
		return CreateCipher(node.GetPrimary().GetText(), password, wrongPkcs12Zero, node.GetSecondary());
	}

	/// <summary>
	/// Resolves the alias, derives a key whose cipher name and sizes depend on the canonical name,
	/// and returns that key after parity adjustment. The password chars are turned into bytes with
	/// wrongPkcs12Zero passed through.
	/// </summary>
	internal ByteSource2 CreateCipher(string name, char[] password, bool wrongPkcs12Zero, DerEncodableBase parameters)
	{
		string algorithm = (string)algorithmAliases[name.ToUpperInvariant()];
		if (algorithm == null)
		{
			throw new ArgumentException("Unknown algorithm name: " + name, nameof(name));
		}
		byte[] passwordBytes = null;
		byte[] salt = null;
		int iterationCount = 0;
		// Salt, iteration count and password bytes are read from the parameters as PbeParameters
		// only when the resolved name passes IsSupported, which runs the name through the alias
		// table again.
		if (IsSupported(algorithm))
		{
			PbeParameters pbeParameters = PbeParameters.GetInstance(parameters);
			salt = pbeParameters.GetSalt();
			iterationCount = pbeParameters.GetIterationCount().IntValue();
			passwordBytes = EncryptionBase.ToBigEndianUnicodeBytes(password, wrongPkcs12Zero);
		}
		ByteSource2 cipher = null;
		// The prefix picks the digest. This group derives with Sha1Hasher, the next group with
		// Sha256Hasher, and the third builds its digest from the tail of the name.
		if (algorithm.StartsWith(StringResolver.Decode(-75937294)))
		{
			EncryptionBase engine = CreateEngine((string)algorithmTypes[algorithm], new Sha1Hasher(), passwordBytes, salt, iterationCount);
			// Within the group, the exact canonical name sets the cipher name and the two sizes.
			// The 128/192/256 variants pass 128 as the second size and the 40-to-192 variants pass
			// 64. A name that matches no branch leaves cipher null.
			if (algorithm.Equals(StringResolver.Decode(-75936448)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 128, 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937067)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 192, 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937154)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 256, 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937699)))
			{
				// These two branches call CreateKeyFromPassword with a single size, 128 or 40.
				cipher = engine.CreateKeyFromPassword(StringResolver.Decode(-75937377), 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75935928)))
			{
				cipher = engine.CreateKeyFromPassword(StringResolver.Decode(-75937377), 40);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75935948)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75936242), 192, 64);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937668)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75936242), 128, 64);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937775)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75935803), 128, 64);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75936309)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75935803), 40, 64);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937387)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75932130), 64, 64);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937354)))
			{
				cipher = engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75935803), 64, 64);
			}
		}
		else if (algorithm.StartsWith(StringResolver.Decode(-75937453)))
		{
			// These are the same three size pairs as the first group's 128/192/256 variants, but
			// they derive with Sha256Hasher.
			EncryptionBase sha256Engine = CreateEngine((string)algorithmTypes[algorithm], new Sha256Hasher(), passwordBytes, salt, iterationCount);
			if (algorithm.Equals(StringResolver.Decode(-75936890)))
			{
				cipher = sha256Engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 128, 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937015)))
			{
				cipher = sha256Engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 192, 128);
			}
			else if (algorithm.Equals(StringResolver.Decode(-75937552)))
			{
				cipher = sha256Engine.CreateKeyFromPasswordAndRevision(StringResolver.Decode(-75937407), 256, 128);
			}
		}
		else if (algorithm.StartsWith(StringResolver.Decode(-75937436)))
		{
			// The digest name is the canonical name minus its first 11 characters.
			string digestName = algorithm.Substring(11);
			ByteSink digest = new ArchiveProvider().CreateDigest(digestName);
			// The digest's ReadInt32 value is multiplied by 8 to give the key size; for example,
			// 32 gives 256.
			int keySize = digest.ReadInt32() * 8;
			cipher = CreateEngine((string)algorithmTypes[algorithm], digest, passwordBytes, salt, iterationCount).CreateKeyFromLength(keySize);
		}
		// Zeroes the byte copy of the password once derivation is done, so it does not stay in
		// memory after return.
		Array.Clear(passwordBytes, 0, passwordBytes.Length);
		return AdjustParity(algorithm, cipher);
	}

	internal object ResolveParameter(ObjectIdentifier oid)
	{
		return CreateDefaultParameter(oid.GetText());
	}

	/// <summary>
	/// Only the primary identifier is read; the node's secondary part is not used here.
	/// </summary>
	internal object ResolveParameter(ValueNode node)
	{
		string name = node.GetPrimary().GetText();
		return CreateDefaultParameter(name);
	}

	/// <summary>
	/// Returns a default parameter object chosen by the suffix of the canonical name, but only when
	/// the name also starts with one of four prefixes. Any other name returns null, and so does a
	/// known prefix with an unlisted suffix.
	/// </summary>
	internal object CreateDefaultParameter(string name)
	{
		string algorithm = (string)algorithmAliases[name.ToUpperInvariant()];
		if (algorithm == null)
		{
			return null;
		}
		if (algorithm.StartsWith(StringResolver.Decode(-75937526)) || algorithm.StartsWith(StringResolver.Decode(-75937509)) || algorithm.StartsWith(StringResolver.Decode(-75937294)) || algorithm.StartsWith(StringResolver.Decode(-75937453)))
		{
			// Two suffixes share one parameter kind. The next two suffixes are the same ones
			// AdjustParity checks, and the last suffix maps to a parameter of the same name.
			if (algorithm.EndsWith(StringResolver.Decode(-75937496)) || algorithm.EndsWith(StringResolver.Decode(-75937479)))
			{
				return ParameterFactory.Create(StringResolver.Decode(-75938109));
			}
			if (algorithm.EndsWith(StringResolver.Decode(-75938083)))
			{
				return ParameterFactory.Create(StringResolver.Decode(-75938065));
			}
			if (algorithm.EndsWith(StringResolver.Decode(-75938055)))
			{
				return ParameterFactory.Create(StringResolver.Decode(-75938162));
			}
			if (algorithm.EndsWith(StringResolver.Decode(-75938145)))
			{
				return ParameterFactory.Create(StringResolver.Decode(-75938135));
			}
			if (algorithm.EndsWith(StringResolver.Decode(-75937377)))
			{
				return ParameterFactory.Create(StringResolver.Decode(-75937377));
			}
		}
		return null;
	}

	/// <summary>
	/// Returns the key unchanged unless the canonical name ends with one of two suffixes; otherwise
	/// every key byte is given odd parity. A ByteSegment is rebuilt around its adjusted inner key,
	/// with its own bytes copied unchanged. Any other key is read as a BinaryResource, and a new
	/// one is returned.
	/// </summary>
	private ByteSource2 AdjustParity(string algorithm, ByteSource2 key)
	{
		int value;
		if (!(algorithm.EndsWith(StringResolver.Decode(-75938083)) | algorithm.EndsWith(StringResolver.Decode(-75938055))))
		{
			return key;
		}
		if (key is ByteSegment)
		{
			ByteSegment segment = (ByteSegment)key;
			return new ByteSegment(AdjustParity(algorithm, segment.GetInner()), segment.CopyBytes());
		}
		byte[] bytes = ((BinaryResource)key).ToArray();
		for (int index = 0; index < bytes.Length; index++)
		{
			value = bytes[index];
			// Keeps bits 1 to 7 and sets bit 0 to the inverted XOR of those bits, so each byte
			// ends with an odd number of 1 bits: 0x00 becomes 0x01, and 0x03 becomes 0x02.
			bytes[index] = (byte)((value & 0xFE) | (((value >> 1) ^ (value >> 2) ^ (value >> 3) ^ (value >> 4) ^ (value >> 5) ^ (value >> 6) ^ (value >> 7) ^ 1) & 1));
		}
		return new BinaryResource(bytes);
	}
}

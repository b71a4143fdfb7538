/*
 * Signs data with an algorithm chosen by name. A digest name normalized through ResourceReader, a
 * fixed separator and a key-algorithm part are joined, and TypeRegistry turns that string into a
 * Cipher. The cipher is then set up for signing with the stored key. The key-taking constructor
 * accepts only DualKeyPair keys.
 */
using System;

internal sealed class Signer
{
	internal Signer(ByteSource2 a, string c)
	{
		this.key = a;
		ResourceReader resourceReader = new ResourceReader();
		this.keyHash = resourceReader.MapName(resourceReader.MapNameUpper(c));
		if (a is DualKeyPair)
		{
			this.nonce = StringResolver.Decode(-75933109);
			return;
		}
		throw new ArgumentException(StringResolver.Decode(-75925050));
	}

	internal Signer(string a)
	{
		ResourceReader resourceReader = new ResourceReader();
		this.keyHash = resourceReader.MapName(resourceReader.MapNameUpper(a));
		this.nonce = StringResolver.Decode(-75933109);
	}

	internal byte[] Sign(byte[] a)
	{
		// The joined string decides which Cipher TypeRegistry creates, so keyHash and nonce must
		// both be set before Sign runs.
		string text = this.keyHash + StringResolver.Decode(-75938632) + this.nonce;
		TypeRegistry typeRegistry = new TypeRegistry();
		Cipher cipher = typeRegistry.CreateHandler(text);
		cipher.Init(true, this.key);
		cipher.Update(a, 0, a.Length);
		return cipher.GenerateSignature();
	}

	internal string GetKeyHash()
	{
		return this.keyHash;
	}

	internal string GetNonce()
	{
		return this.nonce;
	}

	private ByteSource2 key;

	private string keyHash;

	private string nonce;
}

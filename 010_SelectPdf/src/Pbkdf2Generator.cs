/*
 * Derives key and IV bytes in the PBKDF2 pattern. DeriveKey keys the MAC once. For each output
 * block, ComputeBlock MACs the salt and a big-endian block counter, re-MACs that result
 * iterations-1 times, and XORs every result into the block. The CreateParameters overloads convert
 * bit sizes to bytes, derive one buffer and slice the key and IV from it. The MAC and the state
 * buffer are shared by every call on an instance.
 */
using System;
using System.Security.Cryptography;

internal sealed class Pbkdf2Generator : IGenerator
{
private readonly IStreamSink mac;
private readonly byte[] state;

public Pbkdf2Generator(IByteBuffer digest)
{
this.mac = new KeyedHash(digest);
this.state = new byte[this.mac.ghd()];
}

/// <summary>
/// A zero iteration count is rejected. The first MAC result is copied into output before the loop,
/// so one iteration yields it unchanged.
/// </summary>
private void ComputeBlock(byte[] salt, int iterations, byte[] counter, byte[] output, int offset)
{
if (iterations == 0)
{
throw new ArgumentException(StringTable.qdu(-1703152147));
}

if (salt != null)
{
this.mac.ewf(salt, 0, salt.Length);
}
this.mac.ewf(counter, 0, counter.Length);
this.mac.ewf(this.state, 0);

System.Array.Copy(this.state, 0, output, offset, this.state.Length);
for (int i = 1; i < iterations; i++)
{
this.mac.ewf(this.state, 0, this.state.Length);
this.mac.ewf(this.state, 0);
for (int j = 0; j < this.state.Length; j++)
{
output[offset + j] ^= this.state[j];
}
}
}

private byte[] DeriveKey(int length)
{
int block = this.mac.ghd();
// Ceiling division: with 20-byte blocks, 40 bytes need 2 blocks and 16 bytes need 1, which returns
// 20 bytes of which callers use the first 16.
int count = (length + block - 1) / block;
byte[] counter = new byte[4];
byte[] output = new byte[count * block];
int offset = 0;
CipherParameter keyParameter = new KeyParameter(hel);
this.mac.ghc(keyParameter);
for (int i = 1; i <= count; i++)
{
// Increments the 4-byte big-endian counter with carry, so the first block uses 00 00 00 01.
int index = 3;
while (++counter[index] == 0)
{
index--;
}
this.ComputeBlock(hem, hen, counter, output, offset);
offset += block;
}

return output;
}

public override CipherParameter CreateParameters(int keySizeBits)
{
return this.CreateKeyParameter(keySizeBits);
}

public override CipherParameter CreateParameters(string algorithm, int keySizeBits)
{
keySizeBits /= 8;
byte[] keyBytes = this.DeriveKey(keySizeBits);
return KeyParameterFactory.xwx(algorithm, keyBytes, 0, keySizeBits);
}

public override CipherParameter CreateParameters(int keySizeBits, int ivSizeBits)
{
keySizeBits /= 8;
ivSizeBits /= 8;
// Key and IV come from one derivation: 256 and 128 bits give 48 bytes, with the same buffer passed
// again, offset by the key length, for the IV.
byte[] keyAndIv = this.DeriveKey(keySizeBits + ivSizeBits);
return new ParametersWithIv(
new KeyParameter(keyAndIv, 0, keySizeBits),
keyAndIv, keySizeBits, ivSizeBits);
}

public override CipherParameter CreateParameters(string algorithm, int keySizeBits, int ivSizeBits)
{
keySizeBits /= 8;
ivSizeBits /= 8;
byte[] keyBytes = this.DeriveKey(keySizeBits + ivSizeBits);
return new ParametersWithIv(
KeyParameterFactory.xwx(algorithm, keyBytes, 0, keySizeBits),
keyBytes, keySizeBits, ivSizeBits);
}

public override CipherParameter CreateKeyParameter(int keySizeBits)
{
keySizeBits /= 8;
return new KeyParameter(this.DeriveKey(keySizeBits), 0, keySizeBits);
}
}

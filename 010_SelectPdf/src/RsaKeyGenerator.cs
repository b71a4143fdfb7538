/*
 * Makes one RSA key pair and gives it back twice, as XML text: public parameters only for the
 * public builder, and full private parameters for the private one, each put after its Visibility
 * marker.
 */
using System.Security.Cryptography;

internal sealed class RsaKeyGenerator
{
	public RSACryptoServiceProvider CreateRsaProvider()
	{
		// The flag puts the provider's key container in the machine store rather than the user
		// profile.
		return new RSACryptoServiceProvider(new CspParameters
		{
			Flags = CspProviderFlags.UseMachineKeyStore
		});
	}

	public void GenerateKeyPair(ref KeyBuilder publicKey, ref KeyBuilder privateKey)
	{
		RSACryptoServiceProvider rSACryptoServiceProvider = CreateRsaProvider();
		publicKey = new KeyBuilder();
		publicKey.Append(Visibility.PUBLIC);
		publicKey.Append(rSACryptoServiceProvider.ToXmlString(false));
		privateKey = new KeyBuilder();
		privateKey.Append(Visibility.PRIVATE);
		privateKey.Append(rSACryptoServiceProvider.ToXmlString(true));
		// Clear releases the provider once both XML strings have been taken from it.
		rSACryptoServiceProvider.Clear();
	}
}

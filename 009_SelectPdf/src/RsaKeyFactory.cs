/*
 * Builds an RSA provider in the machine key store and exports its public and private halves as XML
 * strings, each wrapped in a labelled AnnotationHolder.
 */
using System.Security.Cryptography;

internal sealed class RsaKeyFactory
{
    /// <summary>Generates strong RSA key pair.</summary>
    public RSACryptoServiceProvider CreateRsaProvider()
    {
        CspParameters parameters = new CspParameters();
        // UseMachineKeyStore places the key container in the machine-level store rather than the
        // current user's profile.
        parameters.Flags = CspProviderFlags.UseMachineKeyStore;
        RSACryptoServiceProvider provider = new RSACryptoServiceProvider(parameters);
        return provider;
    }

    /// <summary>Generates XML-based RSA keys.</summary>
    public void GenerateKeyPair(ref AnnotationHolder publicKey, ref AnnotationHolder privateKey)
    {
        RSACryptoServiceProvider provider = CreateRsaProvider();
        AnnotationHolder publicHolder = new AnnotationHolder();
        publicHolder.SetTarget(KeyLabel.PUBLIC);
        // Both strings come from the same provider, so the pair matches; false exports only the
        // public parameters, true adds the private ones.
        publicHolder.SetLabel(provider.ToXmlString(false));
        publicKey = publicHolder;
        AnnotationHolder privateHolder = new AnnotationHolder();
        privateHolder.SetTarget(KeyLabel.PRIVATE);
        privateHolder.SetLabel(provider.ToXmlString(true));
        privateKey = privateHolder;
        // Clear releases the provider once both XML strings exist; the holders keep only the
        // strings.
        provider.Clear();
    }
}

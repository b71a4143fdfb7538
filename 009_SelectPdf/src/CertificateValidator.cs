/*
 * Derives a verifier name from a signed structure's algorithm identifier at construction, then
 * checks certificates against that structure. Validate runs the cheap checks first (sentinel time,
 * digest match, validity window). Only after those does it run Verify with the issuer's key, and
 * the structure's own Matches check comes last.
 */
using System;

internal sealed class CertificateValidator
{
    private TripleSequence sequence;
    private string signatureAlgorithm;
    private byte[] signatureParameters;

    internal CertificateValidator(TripleSequence sequence)
    {
        this.sequence = sequence;

        ValueNode algorithm = sequence.Mode();
        DerEncodableBase parameters = sequence.Mode().GetSecondary();
        // Only the Key04 algorithm with real parameters (neither absent nor the BinaryChunk
        // instance) takes the parameter-parsing path; any other algorithm uses its raw identifier
        // as the name.
        if (parameters != null
            && !BinaryChunk.Instance.Equals(parameters)
            && algorithm.Identifier().Id() == KeyRegistry.Key04.Id())
        {
            EncodableSequence items = EncodableSequence.ParseObject(parameters);
            ValueNode hashAlgorithm = null;
            for (int i = 0; i != items.GetCount(); i++)
            {
                ResourceKey item = (ResourceKey)items[i];
                int kind = item.GetKind();
                // Tag 0 carries the hash algorithm, tags 1 to 3 are accepted and skipped, and any
                // other tag throws ArgumentException.
                if (kind == 0)
                {
                    hashAlgorithm = ValueNode.Wrap(item);
                    continue;
                }
                if (kind >= 1 && kind <= 3)
                {
                    continue;
                }
                throw new ArgumentException(StringResolver.Decode(-75586074));
            }
            string l = string.Empty;
            // Without tag 0 the parameters take their default hash, the Key03 algorithm.
            string a = hashAlgorithm != null ? hashAlgorithm.Identifier().Id() : KeyRegistry.Key03.Id();
            if (KeyRegistry.Key03.Id().Equals(a))
            {
                l = StringResolver.Decode(-75933326);
            }
            else if (WellKnownKeys.PrimaryKey.Id().Equals(a))
            {
                l = StringResolver.Decode(-75594432);
            }
            else if (WellKnownKeys.SecondaryKey.Id().Equals(a))
            {
                l = StringResolver.Decode(-75933385);
            }
            else if (WellKnownKeys.TertiaryKey.Id().Equals(a))
            {
                l = StringResolver.Decode(-75933971);
            }
            else if (WellKnownKeys.LegacyKey.Id().Equals(a))
            {
                l = StringResolver.Decode(-75934067);
            }
            else
            {
                // An unrecognised hash identifier is kept as it is, so the name becomes that
                // identifier plus the shared suffix.
                l = a;
            }
            this.signatureAlgorithm = l + StringResolver.Decode(-75924617);
        }
        else
        {
            this.signatureAlgorithm = algorithm.Identifier().Id();
        }

        if (this.sequence.Mode().GetSecondary() != null)
        {
            this.signatureParameters = this.sequence.Mode().GetSecondary().TryGetEncoded();
        }
        else
        {
            this.signatureParameters = null;
        }
    }

    internal bool Validate(Record certificate, Record issuer, DateTime now)
    {
        if (now == DateTime.MaxValue)
        {
            return false;
        }
        if (!this.sequence.Digest().IsEquivalentTo(certificate.Algorithm()))
        {
            return false;
        }
        // Both bounds are strict, so a time equal to Primary or Secondary fails. Because of
        // short-circuit evaluation, Verify runs only for a non-null issuer inside the window.
        if (now.CompareTo(this.sequence.Primary().ToDateTime()) > 0 && now.CompareTo(this.sequence.Secondary().ToDateTime()) < 0
            && issuer != null && this.Verify(issuer.CreateHandler()) && this.sequence.Matches(certificate))
        {
            return true;
        }
        return false;
    }

    private bool Verify(FlaggedKey key)
    {
        // The algorithm in Mode must equal the one reported by Key's signature before any
        // cryptographic work is done.
        if (!this.sequence.Mode().Equals(this.sequence.Key().GetSignature()))
            return false;
        TypeRegistry registry = new TypeRegistry();
        Cipher verifier = registry.CreateHandler(this.signatureAlgorithm);
        verifier.Init(false, key);
        byte[] b = this.sequence.Key().TryGetEncoded();
        verifier.Update(b, 0, b.Length);
        // The encoded bytes of Key are the signed data, and the bytes of Salt are checked as the
        // signature.
        if (!verifier.Verify(this.sequence.Salt().GetBytes()))
            return false;
        return true;
    }
}

/*
 * Holds details read from a signer's certificate object. The version entry is turned into a list
 * of byte values, and the serial, issuer, extensions tag, algorithm bytes and identifier are kept
 * for later use. Key information is built from the issuer tag the first time it is requested.
 */
using System;

internal sealed class SignatureInfo {
    private CompositeKey2 certificates;
    private EncodedSequence certificate;
    private ValueNode serial;
    private ValueNode issuer;
    private readonly ElementSet issuerTag;
    private readonly ElementSet extensionsTag;
    private ByteStreamWriter writer;
    private byte[] algorithm;
    private ObjectIdentifier identifier;
    private GlyphLookup keyInfo;

    internal SignatureInfo(EncodedSequence certificateObject, ObjectIdentifier fields, ByteStreamWriter signerProperties) {
        certificate = certificateObject;
        certificates = new CompositeKey2();
        identifier = fields;
        // Any failure while unpacking the version, whether a raw octet value or a tag/value pair,
        // is rethrown as an ArgumentException with a fixed message. The reads below sit outside
        // the try, so their exceptions pass through unchanged.
        try {
            NodeWrapper version = certificateObject.GetVersion();
            if (version.IsRawValue()) {
                OctetStringValue octets = OctetStringValue.GetInstance(version.Unwrap());
                certificates.Add(octets.GetEncoded());
            } else {
                TaggedPair pair = TaggedPair.GetInstance(version.Unwrap());
                certificates.Add(pair.GetTag());
                certificates.Add(pair.GetValue().GetBytes());
            }
        } catch (Exception) {
            throw new ArgumentException("Cannot parse certificate.");
        }

        serial = certificateObject.GetSerial();
        issuerTag = certificateObject.GetIssuerTag();
        extensionsTag = certificateObject.GetExtensionsTag();
        issuer = certificateObject.GetIssuer();

        algorithm = certificateObject.GetAlgorithm().GetOctets();
        writer = signerProperties;
    }
    internal CompositeKey2 GetCertificates() {
        return certificates;
    }
    internal GlyphLookup GetKeyInfo() {
        // Built once on first request and then cached. Stays null when the certificate has no
        // issuer tag.
        if (issuerTag != null && keyInfo == null) {
            keyInfo = new GlyphLookup(issuerTag);
        }
        return keyInfo;
    }
}

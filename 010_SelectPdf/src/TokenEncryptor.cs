/*
 * Wraps bytes, text or a stream in an encrypted element for one recipient key, and checks an
 * existing encryption dictionary. Each Encrypt overload family ends in one full method. That
 * method hands the data, a readable key description, a key id, an optional key name and the
 * options to ElementWrapper.lwc with AttributeKey.aesc. AttachRecipient then writes the key's own
 * object into the resulting dictionary. ValidateToken reads settings instead and stops at the
 * first missing part.
 */
using System;
using System.IO;

internal sealed class TokenEncryptor
{
    /// <summary>
    /// Every byte overload funnels here, so any change to how the wrapper is built or the recipient
    /// is attached applies to all of them.
    /// </summary>
    public static ElementWrapper EncryptBytes(Context context, byte[] data, KeyInfo2 key, AttributeKey keyName, AttributeSet options)
    {
        return AttachRecipient(ElementWrapper.lwc(context, data, DescribeKey(key), DescribeKeyId(key), keyName, options, AttributeKey.aesc), key);
    }

    public static ElementWrapper EncryptBytesWithHeader(Context context, byte[] data, KeyInfo2 key, AttributeSet options)
    {
        // Passes a null key name, so only the options differ from EncryptBytesDefault.
        return EncryptBytes(context, data, key, null, options);
    }

    public static ElementWrapper EncryptBytesDefault(Context context, byte[] data, KeyInfo2 key)
    {
        return EncryptBytes(context, data, key, null, null);
    }

    public static ElementWrapper EncryptText(Context context, string text, KeyInfo2 key, AttributeKey keyName, AttributeSet options)
    {
        return AttachRecipient(ElementWrapper.lwc(context, text, DescribeKey(key), DescribeKeyId(key), keyName, options, AttributeKey.aesc), key);
    }

    public static ElementWrapper EncryptTextWithHeader(Context context, string text, KeyInfo2 key, AttributeKey keyName)
    {
        return EncryptText(context, text, key, keyName, null);
    }

    public static ElementWrapper EncryptTextDefault(Context context, string text, KeyInfo2 key)
    {
        return EncryptText(context, text, key, null, null);
    }

    public static ElementWrapper EncryptStream(Context context, Stream stream, KeyInfo2 key, AttributeKey keyName, AttributeSet options)
    {
        return AttachRecipient(ElementWrapper.lwc(context, stream, DescribeKey(key), DescribeKeyId(key), keyName, options, AttributeKey.aesc), key);
    }

    public static ElementWrapper EncryptStreamWithHeader(Context context, Stream stream, KeyInfo2 key, AttributeKey keyName)
    {
        return EncryptStream(context, stream, key, keyName, null);
    }

    public static ElementWrapper EncryptStreamDefault(Context context, Stream stream, KeyInfo2 key)
    {
        return EncryptStream(context, stream, key, null, null);
    }

    public static ElementWrapper ValidateToken(AttributeSet encryption)
    {
        // A method other than AttributeKey.aesc, the marker the Encrypt methods write, only logs a
        // warning; the checks below still decide success.
        if (!AttributeKey.aesc.Equals(encryption.aagx(AttributeKey.aejy))) {
            LogFactory.pee(typeof(TokenEncryptor)).hgh("Warning: The document doesn't appear to be encrypted using AESV2");
        }
        AttributeSet filters = encryption.aagu(AttributeKey.aerr);
        // Either of the two filter entries is enough; a missing filter set fails the same way as
        // one with neither entry.
        if (filters == null || (filters.aagv(AttributeKey.aesz) == null && filters.aagv(AttributeKey.afmv) == null)) {
            throw new CryptoException4("No Encrypt.CF found");
        }
        if (!AttributeKey.aetg.Equals(encryption.aagx(AttributeKey.afmm))) {
            throw new CryptoException4("No CF.AuthEvent == DocOpen");
        }
        if (!encryption.adqi()) {
            throw new CryptoException4("No Encrypt.Length found");
        }
        ElementWrapper wrapper = ElementWrapper.lwc(encryption);
        // Runs last, after the dictionary checks, so the recipient lookup is never reached for
        // settings already rejected above.
        if (KeyInfo2.adyl(wrapper) == null) {
            throw new CryptoException4("idapp or APClientCertificate is not found from Encrypt.Recipiens");
        }
        return wrapper;
    }

    public static string DescribeKey(KeyInfo2 key)
    {
        // For a key with a certificate the result reads "idapp= <id>, APClientCertificate=
        // <cert>"; without one only the first part appears.
        string description = "idapp= " + key.adym().afpk();
        AttributeKey certificate = key.adyn();
        if (certificate != null) {
            description = description + ", APClientCertificate= " + certificate.afpk();
        }
        return description;
    }

    public static string DescribeKeyId(KeyInfo2 key)
    {
        // The id followed by a colon, passed to lwc beside the description.
        return key.adym().afpk() + ":";
    }

    private static ElementWrapper AttachRecipient(ElementWrapper wrapper, KeyInfo2 key)
    {
        // The cast requires lwc's wrapper to hold a dictionary; anything else throws
        // InvalidCastException here.
        AttributeSet dictionary = (AttributeSet)wrapper.lqq();
        dictionary.aagt(AttributeKey.aesi, key.lqq());
        return wrapper;
    }
}

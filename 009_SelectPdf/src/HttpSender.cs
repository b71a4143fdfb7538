/*
 * Asks an HTTP responder about a certificate's status and returns the parsed reply. RequestBytes
 * calls RequestResult, which calls SendRequest, which calls BuildRequest to encode a query that
 * names the issuer and the certificate's serial number. When no URL is passed, it is read from the
 * certificate. Every failure, whether a missing input, a network error or an unexpected reply,
 * ends in null rather than an exception.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;

internal sealed class HttpSender {
    /// <summary>
    /// The empty catch turns any failure into null. The reply value is read only when GetCount
    /// returns 0.
    /// </summary>
    internal SignedDataReader RequestResult(Record certificate, Record issuer, string url) {
        try {
            ValueReader response = SendRequest(certificate, issuer, url);
            if (response != null) {
                if (response.GetCount() != 0) {
                    return null;
                }

                return (SignedDataReader)response.ReadValue();
            }
        }
        catch {
        }

        return null;
    }

    /// <summary>
    /// Returns the raw reply only when it holds exactly one entry and that entry's optional value
    /// is StatusCodes.Empty. Any other count or value gives null.
    /// </summary>
    internal byte[] RequestBytes(Record certificate, Record issuer, string url) {
        try {
            SignedDataReader result = RequestResult(certificate, issuer, url);
            if (result != null) {
                PlatformProvider[] entries = result.ReadCertificates();
                if (entries.Length == 1 && entries[0].GetOptionalValue() == (object)StatusCodes.Empty) {
                    return result.GetRawData();
                }
            }
        }
        catch {
        }

        return null;
    }

    /// <summary>
    /// The request carries one entry for this issuer and serial number. It has one option, marked
    /// false, holding a fresh token from CreateUniqueToken, wrapped twice in PayloadWriter, so no
    /// two requests are byte-identical.
    /// </summary>
    private RawDataSource BuildRequest(Record issuer, BigInteger serialNumber) {
        SecureSession entry = new SecureSession(StringResolver.Decode(-75933330), issuer, serialNumber);
        ChainBuilder builder = new ChainBuilder();
        builder.AddEntry(entry);
        Dictionary<ObjectIdentifier, LookupKey> options = new Dictionary<ObjectIdentifier, LookupKey>();
        options[ErrorMessages.BaseNameVariant] = new LookupKey(false, new PayloadWriter(new PayloadWriter(TokenFactory.CreateUniqueToken()).GetEncoded()));
        builder.SetOptions(new ExpressionTable((System.Collections.IDictionary)options));
        return builder.Build();
    }

    /// <summary>
    /// Returns null without touching the network when the certificate or issuer is null, or when no
    /// URL is given and none can be read from the certificate.
    /// </summary>
    private ValueReader SendRequest(Record certificate, Record issuer, string url) {
        if (certificate == null || issuer == null) {
            return null;
        }

        if (url == null) {
            PackageReader2 reader = new PackageReader2();
            url = reader.ReadLabel(certificate);
        }

        if (url == null) {
            return null;
        }

        // certificate.Format() supplies the serial number that BuildRequest puts into the query.
        byte[] requestBytes = BuildRequest(issuer, certificate.Format()).GetBytes();
        ValueReader result = null;
        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
        // ContentLength is set before GetRequestStream is called, because HttpWebRequest does not
        // allow it to change once the request stream is open.
        request.ContentLength = (long)requestBytes.Length;
        request.UserAgent = StringResolver.Decode(-75934236);
        request.ProtocolVersion = HttpVersion.Version10;
        request.ContentType = StringResolver.Decode(-75934326);
        request.Accept = StringResolver.Decode(-75934315);
        request.Method = StringResolver.Decode(-75934283);
        Stream requestStream = request.GetRequestStream();
        try {
            requestStream.Write(requestBytes, 0, requestBytes.Length);
        }
        finally {
            requestStream.Close();
        }
        HttpWebResponse response = (HttpWebResponse)request.GetResponse();
        try {
            Stream responseStream = response.GetResponseStream();
            try {
                // The reply is handed to ValueReader before the response stream and response are closed.
                result = new ValueReader(responseStream);
            }
            finally {
                responseStream.Close();
            }
        }
        finally {
            response.Close();
        }
        return result;
    }
}

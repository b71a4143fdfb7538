/*
 * Reads and checks OCSP replies encoded in BER. The constructor and ParseResponse parse the bytes,
 * then CheckStatus rejects any status other than 0 or 1 with a readable exception. ParseResponse
 * also returns the reply's second element. Encode stores a given sequence and writes it back out
 * with the DER encoder.
 */
using System;
using System.IO;
using System.Text;

internal sealed class SignedPackage
{
        private EncodedValue content;

        private IntegerValue identifierValue;

        private EncodedValue response;

        private ObjectIdentifierValue identifier;

        internal SignedPackage(byte[] data)
        {
                // Parsing and the status check both run in the constructor, so a bad reply fails
                // construction.
                BerParser encoding = new BerParser(data);
                Read(encoding);
                ValidateContent();
        }

        internal EncodedValue GetContent()
        {
                return content;
        }

        private void ValidateContent()
        {
                // A content element that is not a sequence becomes null here, which CheckStatus
                // reports as "No response.".
                CheckStatus(content as EncodableSequence);
        }

        internal static EncodedValue ParseResponse(byte[] enveloped, Uri uri)
        {
                // The uri text is used only in error messages.
                string text = ((uri != null) ? uri.ToString() : "(unknown uri)");
                if (enveloped == null || enveloped.Length == 0)
                {
                        throw new Exception("No data received from " + text + ".");
                }
                EncodableSequence sequence = null;
                try
                {
                        // Any parse failure is swallowed and handled like a missing sequence, so
                        // the caller gets the "No data received" message instead of a parser
                        // exception.
                        sequence = new BerParser(enveloped).ReadNextElement() as EncodableSequence;
                }
                catch
                {
                        sequence = null;
                }
                if (sequence == null || sequence.GetCount() < 1)
                {
                        // The message includes the byte count and, when the start of the data is
                        // printable ASCII, a preview of it, such as the text of an error page.
                        throw new Exception("No data received from " + text + " (received " + enveloped.Length.ToString() + " bytes, " + DescribeBytes(enveloped) + ").");
                }
                CheckStatus(sequence, text);
                // The element after the status must exist and be an EncodedValue; otherwise the
                // reply is treated as carrying no response data.
                EncodedValue basicResponse = ((sequence.GetCount() >= 2) ? (sequence[1] as EncodedValue) : null);
                if (basicResponse == null)
                {
                        throw new Exception("No data received from " + text + " (no BasicOCSPResponse found).");
                }
                return basicResponse;
        }

        /// <summary>
        /// Previews at most the first 40 bytes, and only if every one of them is printable ASCII,
        /// tab, LF or CR. For example, a 100-byte plain text body gives its first 40 characters in
        /// quotes with "..." appended, while any binary byte gives an empty string.
        /// </summary>
        private static string DescribeBytes(byte[] bytes)
        {
                int num = Math.Min(bytes.Length, 40);
                for (int i = 0; i < num; i++)
                {
                        byte b = bytes[i];
                        if ((b < 32 || b > 126) && b != 9 && b != 10 && b != 13)
                        {
                                return string.Empty;
                        }
                }
                string text = Encoding.ASCII.GetString(bytes, 0, num).Replace('\r', ' ').Replace('\n', ' ').Trim();
                if (text.Length != 0)
                {
                        return "\"" + text + ((bytes.Length > num) ? "..." : string.Empty) + "\"";
                }
                return string.Empty;
        }

        internal static void CheckStatus(EncodableSequence response)
        {
                CheckStatus(response, (string)null);
        }

        private static void CheckStatus(EncodableSequence response, string uri)
        {
                // A missing or empty reply throws; a first element that is not a non-empty
                // sequence is accepted without a status check.
                if (response == null || response.GetCount() < 1)
                {
                        throw new Exception("No response.");
                }
                EncodableSequence statusSequence = response[0] as EncodableSequence;
                if (statusSequence == null || statusSequence.GetCount() < 1)
                {
                        return;
                }
                int num = -1;
                try
                {
                        IntegerValue integerValue = statusSequence[0] as IntegerValue;
                        if (integerValue != null)
                        {
                                // Reads the third byte of the encoded integer, which in the short
                                // tag-length-value form is the first content byte; encodings
                                // shorter than three bytes give -1.
                                byte[] array = integerValue.Encode();
                                num = ((array == null || array.Length < 3) ? (-1) : array[2]);
                        }
                        else
                        {
                                BinaryValue binaryValue = statusSequence[0] as BinaryValue;
                                if (binaryValue != null && binaryValue.data != null && binaryValue.data.Length >= 1)
                                {
                                        // For a binary value the last data byte is taken as the
                                        // status.
                                        num = binaryValue.data[binaryValue.data.Length - 1];
                                }
                        }
                }
                catch
                {
                        num = -1;
                }
                // Statuses 0 and 1 pass, and so does -1 when no status could be read; everything
                // else throws. For example, status 3 with a uri gives "OCSP <uri> response status
                // 3 (try later).".
                if (num != 0 && num != 1 && num >= 0)
                {
                        string arg;
                        switch (num)
                        {
                        case 2:
                                arg = "internal error";
                                break;
                        case 3:
                                arg = "try later";
                                break;
                        case 4:
                                arg = "signature required";
                                break;
                        case 5:
                                arg = "unauthorized";
                                break;
                        default:
                                arg = "unknown error " + num.ToString();
                                break;
                        }
                        throw new Exception("OCSP " + ((uri != null) ? (uri + " ") : string.Empty) + "response status " + num.ToString() + " (" + arg + ").");
                }
        }

        internal byte[] Encode(EncodedValue response)
        {
                return EncodeResponse(response);
        }

        private void Read(BerParser encoding)
        {
                content = encoding.ReadNextElement();
        }

        /// <summary>
        /// Only a sequence replaces the stored response, and its first element is read through
        /// ObjectIdentifier.GetEncoded4; the bytes returned always come from the stored response
        /// field.
        /// </summary>
        private byte[] EncodeResponse(EncodedValue anyResponse)
        {
                if (anyResponse is EncodableSequence)
                {
                        identifierValue = new IntegerValue(((anyResponse as EncodableSequence)[0] as ObjectIdentifier).GetEncoded4());
                        response = anyResponse;
                }
                return EncodeWithIdentifier();
        }

        private byte[] EncodeWithIdentifier()
        {
                // Keeps the first element as the identifier; an element of another type stores
                // null.
                identifier = (response is EncodableSequence) ? (response as EncodableSequence)[0] as ObjectIdentifierValue : null;
                return EncodeStored();
        }

        private byte[] EncodeStored()
        {
                DerEncoder encoder = new DerEncoder(new MemoryStream());
                return encoder.EncodeValue(response);
        }
}

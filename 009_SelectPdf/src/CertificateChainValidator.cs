/*
 * Works out a certificate's revocation status from signed status responses. Each stored response
 * is checked at both the signing time and the current time. A freshly requested response is
 * checked the same way only if no stored one gave Good. CheckResponse matches the certificate
 * against a response's entries and turns the first in-date match into Good, Revoked or Unknown,
 * verifying the response signer before any Good result. MergeStatus folds each result into the
 * shared status field: Good outranks Unknown, Unknown outranks Revoked, and None changes nothing.
 */
using System;
using System.Collections.Generic;

internal sealed class CertificateChainValidator
{
    private List<SignedDataReader> responses;

    /// <summary>
    /// Accumulated result. It is never reset, so a second GetValidationStatus call on the same
    /// instance starts from the previous outcome.
    /// </summary>
    internal CertificateStatus status;

    internal CertificateChainValidator(List<SignedDataReader> responses)
    {
        this.responses = responses;
    }

    internal CertificateStatus GetValidationStatus(Record certificate, Record issuer, DateTime signingTime)
    {
        DateTime now = DateTime.Now;
        CertificateStatus current = CertificateStatus.None;
        if (this.responses != null)
        {
            foreach (SignedDataReader response in this.responses)
            {
                current = this.CheckResponse(response, certificate, issuer, signingTime);
                this.MergeStatus(current);
                // Checking again at the current time lets a response count even when its cutoff
                // falls between signing and now; either check reporting Good makes the merged
                // status Good.
                current = this.CheckResponse(response, certificate, issuer, now);
                this.MergeStatus(current);
            }
        }
        SignedDataReader onlineResponse;
        // The network request happens only when no stored response produced Good.
        if (this.status != CertificateStatus.Good)
        {
            onlineResponse = this.RequestResponse(certificate, issuer);
            current = this.CheckResponse(onlineResponse, certificate, issuer, signingTime);
            this.MergeStatus(current);
            current = this.CheckResponse(onlineResponse, certificate, issuer, now);
            this.MergeStatus(current);
        }
        return this.status;
    }

    private void MergeStatus(CertificateStatus value)
    {
        // Precedence example: merging Revoked, then Unknown, then Good leaves Good. Merging
        // Unknown then Revoked leaves Unknown, because Revoked is taken only while status is
        // neither Good nor Unknown.
        if (value != CertificateStatus.None)
        {
            if (value == CertificateStatus.Good)
            {
                this.status = value;
            }
            else if (value == CertificateStatus.Unknown && this.status != CertificateStatus.Good)
            {
                this.status = value;
            }
            else if (value == CertificateStatus.Revoked && this.status != CertificateStatus.Good && this.status != CertificateStatus.Unknown)
            {
                this.status = value;
            }
        }
    }

    private CertificateStatus CheckResponse(SignedDataReader response, Record certificate, Record issuer, DateTime time)
    {
        if (response == null)
        {
            return CertificateStatus.None;
        }
        PlatformProvider[] array = response.ReadCertificates();
        for (int num = 0; num < array.Length; num++)
        {
            // A value from the certificate is compared with a value reached through each entry's
            // tertiary format. Only the first matching entry that is still in date decides the
            // result.
            if (certificate.Format().aqsu() == array[num].GetTertiaryFormat().apuc().adra().aqsu())
            {
                GeneralizedTime primaryTime = array[num].GetPrimaryFormat();
                // Without a primary time, the cutoff is the secondary time plus 180 seconds; a
                // check time after the cutoff skips the entry.
                DateTime dateTime = (primaryTime == null) ? array[num].GetSecondaryFormat().ToDateTime().AddSeconds(180.0) : primaryTime.ToDateTime();
                if (time <= dateTime)
                {
                    object state = array[num].GetOptionalValue();
                    // A null optional value, or a state whose Version() is 0, counts as Good.
                    // Version() 1 means Revoked, and any other version means Unknown.
                    if (state == null || (state != null && (state as StateRecord).Version() == 0))
                    {
                        // Throws if no acceptable signer is found, so Good is returned only after
                        // the signer check passes; otherwise the exception escapes through
                        // GetValidationStatus.
                        this.VerifyResponderCertificate(response, issuer);
                        return CertificateStatus.Good;
                    }
                    if (state != null)
                    {
                        if ((state as StateRecord).Version() == 1)
                        {
                            return CertificateStatus.Revoked;
                        }
                        return CertificateStatus.Unknown;
                    }
                }
            }
        }
        return CertificateStatus.None;
    }

    private void VerifyResponderCertificate(SignedDataReader response, Record issuer)
    {
        Record signer = null;
        // The issuer is tried first; chain certificates are searched only if the issuer did not
        // sign the response.
        if (this.IsSignedBy(response, issuer))
        {
            signer = issuer;
        }
        if (signer == null)
        {
            foreach (Record chainCertificate in response.ReadChainCertificates())
            {
                Record candidate;
                try
                {
                    candidate = chainCertificate;
                }
                catch (Exception)
                {
                    continue;
                }
                System.Collections.IList list = null;
                try
                {
                    list = candidate.ListItems();
                    // A chain certificate qualifies only if its listed items contain the resolved
                    // string and it verifies the response signature. An exception from either test
                    // just moves on to the next certificate.
                    if (list != null && list.Contains(StringResolver.Decode(-75934979)) && this.IsSignedBy(response, candidate))
                    {
                        signer = candidate;
                        break;
                    }
                }
                catch (Exception)
                {
                }
            }
            if (signer == null)
            {
                throw new Exception(StringResolver.Decode(-75935099));
            }
        }
        signer.WriteTo(issuer.CreateHandler());
        signer.Touch();
    }

    private bool IsSignedBy(SignedDataReader response, Record certificate)
    {
        bool result;
        try
        {
            // Any exception from verification counts as a failed signature instead of propagating.
            result = response.VerifySignature(certificate.CreateHandler());
        }
        catch (Exception)
        {
            result = false;
        }
        return result;
    }

    private SignedDataReader RequestResponse(Record certificate, Record issuer)
    {
        // Returns null without sending a request only when both certificate and issuer are null.
        if (certificate == null && issuer == null)
        {
            return null;
        }
        HttpSender sender = new HttpSender();
        SignedDataReader response = sender.RequestResult(certificate, issuer, null);
        if (response == null)
        {
            return null;
        }
        // The response is kept only if at least one entry has a null optional value, the case
        // CheckResponse treats as Good. Otherwise null is returned, which CheckResponse turns into
        // None.
        foreach (PlatformProvider entry in response.ReadCertificates())
        {
            if (entry.GetOptionalValue() == null)
            {
                return response;
            }
        }
        return null;
    }
}

/*
 * Holds the details of a certificate: the X509Certificate2 itself, subject, issuer, issue date, a
 * payload and a validity flag. Getters are public or internal, while every setter is internal, so
 * code outside the assembly can only read.
 */
using System;
using System.Security.Cryptography.X509Certificates;

/// <summary>
/// Details of a certificate.
/// </summary>
public sealed class CertificateInfo
{
	private X509Certificate2 certificate;

	private string subject;

	private string issuer;

	private DateTime issueDate;

	private object payload;

	/// <summary>
	/// Starts true, so a new instance reports valid until SetIsValid(false) is called.
	/// </summary>
	private bool isValid = true;

	public CertificateInfo()
	{
	}

	internal string Subject()
	{
		return subject;
	}

	internal void SetSubject(string value)
	{
		subject = value;
	}

	public string Issuer()
	{
		return issuer;
	}

	internal void SetIssuer(string value)
	{
		issuer = value;
	}

	public DateTime IssueDate()
	{
		return issueDate;
	}

	internal void SetIssueDate(DateTime value)
	{
		issueDate = value;
	}

	internal object Payload()
	{
		return payload;
	}

	internal void SetPayload(object value)
	{
		payload = value;
	}

	public bool IsValid()
	{
		return isValid;
	}

	internal void SetIsValid(bool value)
	{
		isValid = value;
	}

	internal X509Certificate2 Certificate()
	{
		return certificate;
	}

	internal void SetCertificate(X509Certificate2 value)
	{
		certificate = value;
	}
}

/*
 * Holds conversion options as plain public fields with no behaviour; most start at their type
 * defaults, but DefaultOptionA, EmbedFonts and DefaultOptionB start true, Ratio at 0.1 and Timeout
 * at 60.
 */
using System.Runtime.CompilerServices;
using System.Threading;
using System.Collections.Specialized;
using System.Security.Cryptography.X509Certificates;
using SelectPdf;

internal sealed class ConversionSettings
{
	public bool OptionA;

	public bool OptionB;

	public bool OptionC;

	public bool ShowFooter;

	public bool DefaultOptionA = true;

	public bool EmbedFonts = true;

	public bool DefaultOptionB = true;

	public float Ratio = 0.1f;

	public int PageWidth;

	public string TextA;

	public string TextB;

	public int NumberA;

	public int Timeout = 60;

	public SecureProtocol Protocol;

	/// <summary>
	/// The option objects and the three name/value collections below are created with the instance,
	/// so callers can fill them without a null check.
	/// </summary>
	public FieldOptions Fields = new FieldOptions();

	public DeviceOptions PrimaryDevice = new DeviceOptions();

	public DeviceOptions SecondaryDevice = new DeviceOptions();

	public bool IsLocked;

	public string UserName;

	public string Password;

	public string Domain;

	public NameValueCollection RequestHeaders = new NameValueCollection();

	public NameValueCollection FormFields = new NameValueCollection();

	public NameValueCollection Cookies = new NameValueCollection();
}

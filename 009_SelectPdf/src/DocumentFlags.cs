/*
 * Holds three optional document flags. Each stays null until set, so callers can tell an unset
 * flag from an explicit false.
 */
#nullable disable
internal sealed class DocumentFlags
{
  private bool? readOnly;
  private bool? untrustedContent;
  private bool? autosubmit;

  public bool? ReadOnly
  {
    get => this.readOnly;
    set => this.readOnly = value;
  }

  public bool? UntrustedContent
  {
    get => this.untrustedContent;
    set => this.untrustedContent = value;
  }

  public bool? Autosubmit
  {
    get => this.autosubmit;
    set => this.autosubmit = value;
  }
}

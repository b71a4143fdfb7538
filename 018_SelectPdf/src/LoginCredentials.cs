/// <summary>
/// Carries three settable strings with no validation; unset values stay null.
/// </summary>
internal sealed class LoginCredentials
{
    public string Response { get; set; }
    public string Username { get; set; }
    public string Password { get; set; }
}

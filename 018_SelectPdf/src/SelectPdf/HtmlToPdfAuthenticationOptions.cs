namespace SelectPdf
{
    /// <summary>
    /// Authentication options when the URL to be converted requires authentication
    /// </summary>
    public class HtmlToPdfAuthenticationOptions
    {
        /// <summary>
        /// Username
        /// </summary>
        public string Username { get; set; }
        /// <summary>
        /// Password
        /// </summary>
        public string Password { get; set; }
    }
}

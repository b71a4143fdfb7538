/*
 * Describes a login form to fill in: the page, CSS selectors for the username, password and submit
 * fields, the credentials, and two delays that both default to 20.
 */
using System.Runtime.CompilerServices;
using Newtonsoft.Json;


namespace SelectPdf
{
	public class LoginOptions
	{
		public string LoginPage {get; set;}

		public string UsernameFieldSelector {get; set;}

		public string PasswordFieldSelector {get; set;}

		public string SubmitButtonSelector {get; set;}

		public string Username {get; set;}

		public string Password {get; set;}

		public int DelayBefore {get; set;} = 20;

		public int DelayAfter {get; set;} = 20;
	}
}

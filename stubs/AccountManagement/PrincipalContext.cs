// Stands in for the Windows domain (Active Directory) that System.DirectoryServices.AccountManagement
// signs in against, which can't be reached here: only the members the callers use. The domain's
// accounts are the lines "user name=password" of the file named by the appSetting
// ActiveDirectoryAccounts (default ad-accounts.txt beside the program); user names compare without case.
using System.Configuration;
using System.IO;
using System.Linq;

namespace System.DirectoryServices.AccountManagement
{
    public enum ContextType
    {
        Domain = 1
    }

    public class PrincipalContext : IDisposable
    {
        public PrincipalContext(ContextType contextType) { }

        public bool ValidateCredentials(string userName, string password)
        {
            var accounts = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["ActiveDirectoryAccounts"] ?? "ad-accounts.txt");
            return File.Exists(accounts) && File.ReadLines(accounts).Any(line =>
                line.IndexOf('=') > 0
                && string.Equals(line.Substring(0, line.IndexOf('=')), userName, StringComparison.OrdinalIgnoreCase)
                && line.Substring(line.IndexOf('=') + 1) == password);
        }

        public void Dispose() { }
    }
}

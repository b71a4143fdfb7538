/*
 * Console entry point that reads a client id, a tenant id and an optional third argument, then
 * prints the access token from Azure. It returns 0 on success, or 1 on a wrong argument count or
 * any exception.
 */
using System;

namespace AzureLogin
{
    class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2 || args.Length > 3)
            {
                Console.WriteLine($"Error:{Environment.NewLine}Invalid parameters");
                return 1;
            }

            var localClientId = args[0];
            var localTenantId = args[1];
            // Any third argument other than "-forceLogin" is accepted but leaves forceLogin false.
            var localForceLogin = args.Length == 3 && args[2] == "-forceLogin";

            var azure = new Azure(localClientId, localTenantId, localForceLogin);
            try
            {
                Console.WriteLine(azure.GetAccessToken().GetAwaiter().GetResult());
                return 0;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Error:{Environment.NewLine}{ex}");
                return 1;
            }
        }
    }
}
